Partial Public Class SimulationSettingsDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.DXTabCtrlMain = New DevExpress.XtraTab.XtraTabControl
        Me.DXTabPageGeneral = New DevExpress.XtraTab.XtraTabPage
        Me.TLPanelGeneral = New System.Windows.Forms.TableLayoutPanel
        Me.PalGroupStandardRecalc = New Galvator.DT.CoreUI.PalGroupControl
        Me.TLPanelStandardRecalc = New System.Windows.Forms.TableLayoutPanel
        Me.DXCheckButtonStaticValues = New DevExpress.XtraEditors.CheckEdit
        Me.DXCheckButtonRandomValues = New DevExpress.XtraEditors.CheckEdit
        Me.DXComboStaticValueDefaultPercentile = New DevExpress.XtraEditors.ComboBoxEdit
        Me.DXComboStaticValueDefault = New DevExpress.XtraEditors.ComboBoxEdit
        Me.PalTLPLabelActiveSimulationNumber = New Galvator.DT.CoreUI.PalTLPLabel
        Me.PalTLPLabelStaticValueDefault = New Galvator.DT.CoreUI.PalTLPLabel
        Me.PalTLPLabelStaticValueDefaultPercentile = New Galvator.DT.CoreUI.PalTLPLabel
        Me.DXTextActiveSimulationNumber = New DevExpress.XtraEditors.TextEdit
        Me.PalGroupSimulationRuntime = New Galvator.DT.CoreUI.PalGroupControl
        Me.TLPanelSimulationRuntime = New System.Windows.Forms.TableLayoutPanel
        Me.PalLabelAutoMaximum = New Galvator.DT.CoreUI.PalTLPLabel
        Me.DXComboNoSimulations = New DevExpress.XtraEditors.ComboBoxEdit
        Me.DXComboNoIterations = New DevExpress.XtraEditors.ComboBoxEdit
        Me.PalTLPLabelNoIterations = New Galvator.DT.CoreUI.PalTLPLabel
        Me.PalTLPLabelNoSimulations = New Galvator.DT.CoreUI.PalTLPLabel
        Me.PalTLPLabelMultipleCpuSupport = New Galvator.DT.CoreUI.PalTLPLabel
        Me.DXComboMultipleCPUSupport = New DevExpress.XtraEditors.ComboBoxEdit
        Me.DXButtonSimulationNames = New DevExpress.XtraEditors.SimpleButton
        Me.PalTLPLabelNoCPUs = New Galvator.DT.CoreUI.PalTLPLabel
        Me.PalComboNoCPUs = New Galvator.DT.CoreUI.PalComboEdit
        Me.PalTextAutoMaximum = New Galvator.DT.CoreUI.PalTextEdit
        Me.DXTabPageView = New DevExpress.XtraTab.XtraTabPage
        Me.TLPanelView = New System.Windows.Forms.TableLayoutPanel
        Me.PalGroupDefaultResultsDisplay = New Galvator.DT.CoreUI.PalGroupControl
        Me.PalRadioGroupAutomaticResults = New Galvator.DT.CoreUI.PalRadioGroup
        Me.PalGroupViewOptions = New Galvator.DT.CoreUI.PalGroupControl
        Me.TLPanelViewOptions = New System.Windows.Forms.TableLayoutPanel
        Me.PalTLPCheckMinimizeExcel = New Galvator.DT.CoreUI.PalTLPCheckEdit
        Me.PalTLPCheckShowSimulationProgressWindow = New Galvator.DT.CoreUI.PalTLPCheckEdit
        Me.PalTLPCheckLiveUpdate = New Galvator.DT.CoreUI.PalTLPCheckEdit
        Me.PalTLPCheckShowExcelRecalculations = New Galvator.DT.CoreUI.PalTLPCheckEdit
        Me.PalTLPCheckPauseOnOutputErrors = New Galvator.DT.CoreUI.PalTLPCheckEdit
        Me.DXTabPageSampling = New DevExpress.XtraTab.XtraTabPage
        Me.TLPanelSampling = New System.Windows.Forms.TableLayoutPanel
        Me.PalGroupRandomNumbers = New Galvator.DT.CoreUI.PalGroupControl
        Me.TLPanelRandomNumbers = New System.Windows.Forms.TableLayoutPanel
        Me.PalTLPLabelSamplingType = New Galvator.DT.CoreUI.PalTLPLabel
        Me.PalTLPLabelRandomNumberGenerator = New Galvator.DT.CoreUI.PalTLPLabel
        Me.PalTLPLabelInitialSeed = New Galvator.DT.CoreUI.PalTLPLabel
        Me.PalTLPLabelSeedForMultipleSimulations = New Galvator.DT.CoreUI.PalTLPLabel
        Me.DXComboSamplingType = New DevExpress.XtraEditors.ComboBoxEdit
        Me.DXComboRandomNumberGenerator = New DevExpress.XtraEditors.ComboBoxEdit
        Me.DXComboInitialSeed = New DevExpress.XtraEditors.ComboBoxEdit
        Me.DXComboMultipleSimulationsSeed = New DevExpress.XtraEditors.ComboBoxEdit
        Me.DXTextInitialSeed = New DevExpress.XtraEditors.TextEdit
        Me.PalGroupOtherSamplingOptions = New Galvator.DT.CoreUI.PalGroupControl
        Me.TLPanelOtherSamplingOptions = New System.Windows.Forms.TableLayoutPanel
        Me.DXComboCorrelations = New DevExpress.XtraEditors.ComboBoxEdit
        Me.PalTLPLabelCorrelations = New Galvator.DT.CoreUI.PalTLPLabel
        Me.PalTLPLabelCollectDistributionSamples = New Galvator.DT.CoreUI.PalTLPLabel
        Me.PalTLPLabelSmartSensitivityAnalysis = New Galvator.DT.CoreUI.PalTLPLabel
        Me.PalTLPLabelUpdateStatisticFunctions = New Galvator.DT.CoreUI.PalTLPLabel
        Me.DXComboCollectDistributionSamples = New DevExpress.XtraEditors.ComboBoxEdit
        Me.DXComboSmartSensitivityAnalysis = New DevExpress.XtraEditors.ComboBoxEdit
        Me.DXComboUpdateStatisticFunctions = New DevExpress.XtraEditors.ComboBoxEdit
        Me.DXTabPageMacros = New DevExpress.XtraTab.XtraTabPage
        Me.TLPanelMacros = New System.Windows.Forms.TableLayoutPanel
        Me.PalGroupRunDuringSimulation = New Galvator.DT.CoreUI.PalGroupControl
        Me.TLPanelMacroMode = New System.Windows.Forms.TableLayoutPanel
        Me.DXComboExcelTool = New DevExpress.XtraEditors.ComboBoxEdit
        Me.DXCheckEditVBAMacros = New DevExpress.XtraEditors.CheckEdit
        Me.DXCheckEditExcelTool = New DevExpress.XtraEditors.CheckEdit
        Me.DXPanelMacros = New DevExpress.XtraEditors.PanelControl
        Me.DXPanelVBAMacros = New DevExpress.XtraEditors.PanelControl
        Me.TLPanelVBAMacros = New System.Windows.Forms.TableLayoutPanel
        Me.PalGroupMacroAdditionalCalculations = New Galvator.DT.CoreUI.PalGroupControl
        Me.TLPanelMacroAdditionalCalculations = New System.Windows.Forms.TableLayoutPanel
        Me.PalRadioGroupMacroAdditionalCalculations = New Galvator.DT.CoreUI.PalRadioGroup
        Me.PalGroupMacros = New Galvator.DT.CoreUI.PalGroupControl
        Me.TLPanelRunMacro = New System.Windows.Forms.TableLayoutPanel
        Me.PalTLPCheckMacroBeforeSimulation = New Galvator.DT.CoreUI.PalTLPCheckEdit
        Me.PalTLPCheckMacroBeforeRecalc = New Galvator.DT.CoreUI.PalTLPCheckEdit
        Me.PalTLPCheckMacroAfterRecalc = New Galvator.DT.CoreUI.PalTLPCheckEdit
        Me.PalTLPCheckMacroAfterSimulation = New Galvator.DT.CoreUI.PalTLPCheckEdit
        Me.DXTextMacroBeforeSimulation = New DevExpress.XtraEditors.TextEdit
        Me.DXTextMacroBeforeRecalc = New DevExpress.XtraEditors.TextEdit
        Me.DXTextMacroAfterRecalc = New DevExpress.XtraEditors.TextEdit
        Me.DXTextMacroAfterSimulation = New DevExpress.XtraEditors.TextEdit
        Me.DXPanelExcelTool = New DevExpress.XtraEditors.PanelControl
        Me.TLPanelExcelTool = New System.Windows.Forms.TableLayoutPanel
        Me.PalGroupExcelTool = New Galvator.DT.CoreUI.PalGroupControl
        Me.TLPanelGoalSeekTool = New System.Windows.Forms.TableLayoutPanel
        Me.PalTLPLabelExcelToolTargetCell = New Galvator.DT.CoreUI.PalTLPLabel
        Me.PalTLPLabelExcelToolValue = New Galvator.DT.CoreUI.PalTLPLabel
        Me.PalTLPLabelExcelToolChangeCell = New Galvator.DT.CoreUI.PalTLPLabel
        Me.PalRangeSelectorExcelToolTargetCell = New Galvator.DT.XLUtil.ExcelTextEdit
        Me.PalRangeSelectorExcelToolChangeCell = New Galvator.DT.XLUtil.ExcelTextEdit
        Me.DXTextExcelToolValue = New DevExpress.XtraEditors.TextEdit
        Me.DXLabelExcelToolDescription = New DevExpress.XtraEditors.LabelControl
        Me.DXSeparatorExcelTool = New DevExpress.XtraEditors.SeparatorControl
        Me.DXTabPageConvergence = New DevExpress.XtraTab.XtraTabPage
        Me.TLPanelConvergence = New System.Windows.Forms.TableLayoutPanel
        Me.TLPanelConvergenceOptions = New System.Windows.Forms.TableLayoutPanel
        Me.PalTLPCheckConvergenceTesting = New Galvator.DT.CoreUI.PalTLPCheckEdit
        Me.PalTLPLabelConvergenceTestingPeriodSuffix = New Galvator.DT.CoreUI.PalTLPLabel
        Me.DXTextConvergenceTestingPeriod = New DevExpress.XtraEditors.TextEdit
        Me.PalGroupConvergenceTests = New Galvator.DT.CoreUI.PalGroupControl
        Me.TLPanelFrameConvergenceTests = New System.Windows.Forms.TableLayoutPanel
        Me.PalTLPCheckConvergenceTestMean = New Galvator.DT.CoreUI.PalTLPCheckEdit
        Me.PalTLPCheckConvergenceTestStdDeviation = New Galvator.DT.CoreUI.PalTLPCheckEdit
        Me.PalTLPCheckConvergenceTestPercentile = New Galvator.DT.CoreUI.PalTLPCheckEdit
        Me.DXComboConvergencePercentile = New DevExpress.XtraEditors.ComboBoxEdit
        Me.PalGroupConvergenceMonitor = New Galvator.DT.CoreUI.PalGroupControl
        Me.TLPanelConvergenceMonitor = New System.Windows.Forms.TableLayoutPanel
        Me.PalRadioGroupMonitor = New Galvator.DT.CoreUI.PalRadioGroup
        Me.PalGroupConvergenceDefaultOptions = New Galvator.DT.CoreUI.PalGroupControl
        Me.TLPanelConvergenceDefaultOptions = New System.Windows.Forms.TableLayoutPanel
        Me.PalTLPLabelConvergenceTolerance = New Galvator.DT.CoreUI.PalTLPLabel
        Me.PalTLPLabelConvergenceConfidenceLevel = New Galvator.DT.CoreUI.PalTLPLabel
        Me.DXComboConvergenceTolerance = New DevExpress.XtraEditors.ComboBoxEdit
        Me.DXComboConvergenceConfidenceLevel = New DevExpress.XtraEditors.ComboBoxEdit
        Me.DXPanelSeparator3 = New DevExpress.XtraEditors.PanelControl
        Me.DXDropDownButtonDefaults = New DevExpress.XtraEditors.DropDownButton
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXTabCtrlMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabCtrlMain.SuspendLayout()
        Me.DXTabPageGeneral.SuspendLayout()
        Me.TLPanelGeneral.SuspendLayout()
        CType(Me.PalGroupStandardRecalc, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupStandardRecalc.SuspendLayout()
        Me.TLPanelStandardRecalc.SuspendLayout()
        CType(Me.DXCheckButtonStaticValues.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckButtonRandomValues.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXComboStaticValueDefaultPercentile.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXComboStaticValueDefault.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXTextActiveSimulationNumber.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupSimulationRuntime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupSimulationRuntime.SuspendLayout()
        Me.TLPanelSimulationRuntime.SuspendLayout()
        CType(Me.DXComboNoSimulations.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXComboNoIterations.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXComboMultipleCPUSupport.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalComboNoCPUs.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextAutoMaximum.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabPageView.SuspendLayout()
        Me.TLPanelView.SuspendLayout()
        CType(Me.PalGroupDefaultResultsDisplay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupDefaultResultsDisplay.SuspendLayout()
        CType(Me.PalRadioGroupAutomaticResults.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupViewOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupViewOptions.SuspendLayout()
        Me.TLPanelViewOptions.SuspendLayout()
        CType(Me.PalTLPCheckMinimizeExcel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckShowSimulationProgressWindow.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckLiveUpdate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckShowExcelRecalculations.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckPauseOnOutputErrors.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabPageSampling.SuspendLayout()
        Me.TLPanelSampling.SuspendLayout()
        CType(Me.PalGroupRandomNumbers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupRandomNumbers.SuspendLayout()
        Me.TLPanelRandomNumbers.SuspendLayout()
        CType(Me.DXComboSamplingType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXComboRandomNumberGenerator.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXComboInitialSeed.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXComboMultipleSimulationsSeed.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXTextInitialSeed.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupOtherSamplingOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupOtherSamplingOptions.SuspendLayout()
        Me.TLPanelOtherSamplingOptions.SuspendLayout()
        CType(Me.DXComboCorrelations.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXComboCollectDistributionSamples.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXComboSmartSensitivityAnalysis.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXComboUpdateStatisticFunctions.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabPageMacros.SuspendLayout()
        Me.TLPanelMacros.SuspendLayout()
        CType(Me.PalGroupRunDuringSimulation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupRunDuringSimulation.SuspendLayout()
        Me.TLPanelMacroMode.SuspendLayout()
        CType(Me.DXComboExcelTool.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckEditVBAMacros.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckEditExcelTool.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMacros, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMacros.SuspendLayout()
        CType(Me.DXPanelVBAMacros, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelVBAMacros.SuspendLayout()
        Me.TLPanelVBAMacros.SuspendLayout()
        CType(Me.PalGroupMacroAdditionalCalculations, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupMacroAdditionalCalculations.SuspendLayout()
        Me.TLPanelMacroAdditionalCalculations.SuspendLayout()
        CType(Me.PalRadioGroupMacroAdditionalCalculations.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupMacros, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupMacros.SuspendLayout()
        Me.TLPanelRunMacro.SuspendLayout()
        CType(Me.PalTLPCheckMacroBeforeSimulation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckMacroBeforeRecalc.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckMacroAfterRecalc.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckMacroAfterSimulation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXTextMacroBeforeSimulation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXTextMacroBeforeRecalc.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXTextMacroAfterRecalc.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXTextMacroAfterSimulation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelExcelTool, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelExcelTool.SuspendLayout()
        Me.TLPanelExcelTool.SuspendLayout()
        CType(Me.PalGroupExcelTool, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupExcelTool.SuspendLayout()
        Me.TLPanelGoalSeekTool.SuspendLayout()
        CType(Me.DXTextExcelToolValue.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXSeparatorExcelTool, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabPageConvergence.SuspendLayout()
        Me.TLPanelConvergence.SuspendLayout()
        Me.TLPanelConvergenceOptions.SuspendLayout()
        CType(Me.PalTLPCheckConvergenceTesting.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXTextConvergenceTestingPeriod.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupConvergenceTests, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupConvergenceTests.SuspendLayout()
        Me.TLPanelFrameConvergenceTests.SuspendLayout()
        CType(Me.PalTLPCheckConvergenceTestMean.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckConvergenceTestStdDeviation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckConvergenceTestPercentile.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXComboConvergencePercentile.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupConvergenceMonitor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupConvergenceMonitor.SuspendLayout()
        Me.TLPanelConvergenceMonitor.SuspendLayout()
        CType(Me.PalRadioGroupMonitor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupConvergenceDefaultOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupConvergenceDefaultOptions.SuspendLayout()
        Me.TLPanelConvergenceDefaultOptions.SuspendLayout()
        CType(Me.DXComboConvergenceTolerance.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXComboConvergenceConfidenceLevel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonDefaults)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator3)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 380)
        Me.DXPanelBottom.Size = New System.Drawing.Size(433, 24)
        Me.DXPanelBottom.TabIndex = 146
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator3, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonDefaults, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.DXTabCtrlMain)
        Me.DXPanelMain.Size = New System.Drawing.Size(433, 370)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(443, 409)
        '
        'DXTabCtrlMain
        '
        Me.DXTabCtrlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXTabCtrlMain.Location = New System.Drawing.Point(0, 0)
        Me.DXTabCtrlMain.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.DXTabCtrlMain.Name = "DXTabCtrlMain"
        Me.DXTabCtrlMain.SelectedTabPage = Me.DXTabPageGeneral
        Me.DXTabCtrlMain.Size = New System.Drawing.Size(433, 370)
        Me.DXTabCtrlMain.TabIndex = 3
        Me.DXTabCtrlMain.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.DXTabPageGeneral, Me.DXTabPageView, Me.DXTabPageSampling, Me.DXTabPageMacros, Me.DXTabPageConvergence})
        '
        'DXTabPageGeneral
        '
        Me.DXTabPageGeneral.Appearance.PageClient.BackColor = System.Drawing.SystemColors.Control
        Me.DXTabPageGeneral.Appearance.PageClient.Options.UseBackColor = True
        Me.DXTabPageGeneral.Controls.Add(Me.TLPanelGeneral)
        Me.DXTabPageGeneral.Name = "DXTabPageGeneral"
        Me.DXTabPageGeneral.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageGeneral.Size = New System.Drawing.Size(431, 345)
        Me.DXTabPageGeneral.Text = "General"
        '
        'TLPanelGeneral
        '
        Me.TLPanelGeneral.AutoSize = True
        Me.TLPanelGeneral.ColumnCount = 1
        Me.TLPanelGeneral.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelGeneral.Controls.Add(Me.PalGroupStandardRecalc, 0, 1)
        Me.TLPanelGeneral.Controls.Add(Me.PalGroupSimulationRuntime, 0, 0)
        Me.TLPanelGeneral.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelGeneral.Location = New System.Drawing.Point(5, 5)
        Me.TLPanelGeneral.Name = "TLPanelGeneral"
        Me.TLPanelGeneral.RowCount = 2
        Me.TLPanelGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelGeneral.Size = New System.Drawing.Size(421, 335)
        Me.TLPanelGeneral.TabIndex = 5
        '
        'PalGroupStandardRecalc
        '
        Me.PalGroupStandardRecalc.AutoSize = True
        Me.PalGroupStandardRecalc.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupStandardRecalc.CaptionImageOptions.Location = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupStandardRecalc.Controls.Add(Me.TLPanelStandardRecalc)
        Me.PalGroupStandardRecalc.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupStandardRecalc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupStandardRecalc.Location = New System.Drawing.Point(0, 131)
        Me.PalGroupStandardRecalc.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.PalGroupStandardRecalc.Name = "PalGroupStandardRecalc"
        Me.PalGroupStandardRecalc.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupStandardRecalc.Size = New System.Drawing.Size(421, 204)
        Me.PalGroupStandardRecalc.TabIndex = 24
        Me.PalGroupStandardRecalc.Text = "When a Simulation is Not Running, Distributions Return"
        '
        'TLPanelStandardRecalc
        '
        Me.TLPanelStandardRecalc.AutoSize = True
        Me.TLPanelStandardRecalc.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelStandardRecalc.ColumnCount = 2
        Me.TLPanelStandardRecalc.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 59.89583!))
        Me.TLPanelStandardRecalc.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.10417!))
        Me.TLPanelStandardRecalc.Controls.Add(Me.DXCheckButtonStaticValues, 0, 1)
        Me.TLPanelStandardRecalc.Controls.Add(Me.DXCheckButtonRandomValues, 0, 0)
        Me.TLPanelStandardRecalc.Controls.Add(Me.DXComboStaticValueDefaultPercentile, 1, 3)
        Me.TLPanelStandardRecalc.Controls.Add(Me.DXComboStaticValueDefault, 1, 2)
        Me.TLPanelStandardRecalc.Controls.Add(Me.PalTLPLabelActiveSimulationNumber, 0, 5)
        Me.TLPanelStandardRecalc.Controls.Add(Me.PalTLPLabelStaticValueDefault, 0, 2)
        Me.TLPanelStandardRecalc.Controls.Add(Me.PalTLPLabelStaticValueDefaultPercentile, 0, 3)
        Me.TLPanelStandardRecalc.Controls.Add(Me.DXTextActiveSimulationNumber, 1, 5)
        Me.TLPanelStandardRecalc.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelStandardRecalc.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelStandardRecalc.Name = "TLPanelStandardRecalc"
        Me.TLPanelStandardRecalc.RowCount = 6
        Me.TLPanelStandardRecalc.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelStandardRecalc.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 23.0!))
        Me.TLPanelStandardRecalc.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelStandardRecalc.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelStandardRecalc.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 16.0!))
        Me.TLPanelStandardRecalc.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelStandardRecalc.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelStandardRecalc.Size = New System.Drawing.Size(403, 143)
        Me.TLPanelStandardRecalc.TabIndex = 25
        '
        'DXCheckButtonStaticValues
        '
        Me.DXCheckButtonStaticValues.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXCheckButtonStaticValues.Location = New System.Drawing.Point(3, 29)
        Me.DXCheckButtonStaticValues.Name = "DXCheckButtonStaticValues"
        Me.DXCheckButtonStaticValues.Properties.Caption = "Static Values"
        Me.DXCheckButtonStaticValues.Properties.CheckStyle = CType(DevExpress.XtraEditors.Controls.CheckStyles.Radio, DevExpress.XtraEditors.Controls.CheckStyles)
        Me.DXCheckButtonStaticValues.Size = New System.Drawing.Size(235, 20)
        Me.DXCheckButtonStaticValues.TabIndex = 27
        '
        'DXCheckButtonRandomValues
        '
        Me.DXCheckButtonRandomValues.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXCheckButtonRandomValues.Location = New System.Drawing.Point(3, 3)
        Me.DXCheckButtonRandomValues.Name = "DXCheckButtonRandomValues"
        Me.DXCheckButtonRandomValues.Properties.Caption = "Random Values"
        Me.DXCheckButtonRandomValues.Properties.CheckStyle = CType(DevExpress.XtraEditors.Controls.CheckStyles.Radio, DevExpress.XtraEditors.Controls.CheckStyles)
        Me.DXCheckButtonRandomValues.Size = New System.Drawing.Size(235, 20)
        Me.DXCheckButtonRandomValues.TabIndex = 26
        '
        'DXComboStaticValueDefaultPercentile
        '
        Me.DXComboStaticValueDefaultPercentile.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXComboStaticValueDefaultPercentile.Location = New System.Drawing.Point(244, 78)
        Me.DXComboStaticValueDefaultPercentile.Name = "DXComboStaticValueDefaultPercentile"
        Me.DXComboStaticValueDefaultPercentile.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboStaticValueDefaultPercentile.Size = New System.Drawing.Size(156, 20)
        Me.DXComboStaticValueDefaultPercentile.TabIndex = 32
        '
        'DXComboStaticValueDefault
        '
        Me.DXComboStaticValueDefault.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXComboStaticValueDefault.Location = New System.Drawing.Point(244, 52)
        Me.DXComboStaticValueDefault.Name = "DXComboStaticValueDefault"
        Me.DXComboStaticValueDefault.Properties.AutoComplete = False
        Me.DXComboStaticValueDefault.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboStaticValueDefault.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXComboStaticValueDefault.Size = New System.Drawing.Size(156, 20)
        Me.DXComboStaticValueDefault.TabIndex = 29
        '
        'PalTLPLabelActiveSimulationNumber
        '
        Me.PalTLPLabelActiveSimulationNumber.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelActiveSimulationNumber.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelActiveSimulationNumber.Location = New System.Drawing.Point(3, 125)
        Me.PalTLPLabelActiveSimulationNumber.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.PalTLPLabelActiveSimulationNumber.Name = "PalTLPLabelActiveSimulationNumber"
        Me.PalTLPLabelActiveSimulationNumber.Size = New System.Drawing.Size(215, 13)
        Me.PalTLPLabelActiveSimulationNumber.TabIndex = 34
        Me.PalTLPLabelActiveSimulationNumber.Text = "By Default, Functions Use Simulation Number"
        '
        'PalTLPLabelStaticValueDefault
        '
        Me.PalTLPLabelStaticValueDefault.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelStaticValueDefault.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelStaticValueDefault.Location = New System.Drawing.Point(21, 57)
        Me.PalTLPLabelStaticValueDefault.Margin = New System.Windows.Forms.Padding(21, 8, 3, 3)
        Me.PalTLPLabelStaticValueDefault.Name = "PalTLPLabelStaticValueDefault"
        Me.PalTLPLabelStaticValueDefault.Size = New System.Drawing.Size(178, 13)
        Me.PalTLPLabelStaticValueDefault.TabIndex = 28
        Me.PalTLPLabelStaticValueDefault.Text = "&Where RiskStatic Is Not Defined, Use"
        '
        'PalTLPLabelStaticValueDefaultPercentile
        '
        Me.PalTLPLabelStaticValueDefaultPercentile.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelStaticValueDefaultPercentile.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelStaticValueDefaultPercentile.Location = New System.Drawing.Point(21, 83)
        Me.PalTLPLabelStaticValueDefaultPercentile.Margin = New System.Windows.Forms.Padding(21, 8, 3, 3)
        Me.PalTLPLabelStaticValueDefaultPercentile.Name = "PalTLPLabelStaticValueDefaultPercentile"
        Me.PalTLPLabelStaticValueDefaultPercentile.Size = New System.Drawing.Size(47, 13)
        Me.PalTLPLabelStaticValueDefaultPercentile.TabIndex = 31
        Me.PalTLPLabelStaticValueDefaultPercentile.Text = "&Percentile"
        '
        'DXTextActiveSimulationNumber
        '
        Me.DXTextActiveSimulationNumber.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXTextActiveSimulationNumber.Location = New System.Drawing.Point(244, 120)
        Me.DXTextActiveSimulationNumber.Name = "DXTextActiveSimulationNumber"
        Me.DXTextActiveSimulationNumber.Size = New System.Drawing.Size(50, 20)
        Me.DXTextActiveSimulationNumber.TabIndex = 35
        '
        'PalGroupSimulationRuntime
        '
        Me.PalGroupSimulationRuntime.AutoSize = True
        Me.PalGroupSimulationRuntime.CaptionImageOptions.Location = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupSimulationRuntime.Controls.Add(Me.TLPanelSimulationRuntime)
        Me.PalGroupSimulationRuntime.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupSimulationRuntime.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupSimulationRuntime.Location = New System.Drawing.Point(0, 8)
        Me.PalGroupSimulationRuntime.Margin = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.PalGroupSimulationRuntime.Name = "PalGroupSimulationRuntime"
        Me.PalGroupSimulationRuntime.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupSimulationRuntime.Size = New System.Drawing.Size(421, 113)
        Me.PalGroupSimulationRuntime.TabIndex = 6
        Me.PalGroupSimulationRuntime.Text = "Simulation Runtime"
        '
        'TLPanelSimulationRuntime
        '
        Me.TLPanelSimulationRuntime.AutoSize = True
        Me.TLPanelSimulationRuntime.ColumnCount = 4
        Me.TLPanelSimulationRuntime.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 39.73911!))
        Me.TLPanelSimulationRuntime.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 23.80946!))
        Me.TLPanelSimulationRuntime.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 17.199!))
        Me.TLPanelSimulationRuntime.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 19.25243!))
        Me.TLPanelSimulationRuntime.Controls.Add(Me.PalLabelAutoMaximum, 2, 0)
        Me.TLPanelSimulationRuntime.Controls.Add(Me.DXComboNoSimulations, 1, 1)
        Me.TLPanelSimulationRuntime.Controls.Add(Me.DXComboNoIterations, 1, 0)
        Me.TLPanelSimulationRuntime.Controls.Add(Me.PalTLPLabelNoIterations, 0, 0)
        Me.TLPanelSimulationRuntime.Controls.Add(Me.PalTLPLabelNoSimulations, 0, 1)
        Me.TLPanelSimulationRuntime.Controls.Add(Me.PalTLPLabelMultipleCpuSupport, 0, 2)
        Me.TLPanelSimulationRuntime.Controls.Add(Me.DXComboMultipleCPUSupport, 1, 2)
        Me.TLPanelSimulationRuntime.Controls.Add(Me.DXButtonSimulationNames, 2, 1)
        Me.TLPanelSimulationRuntime.Controls.Add(Me.PalTLPLabelNoCPUs, 2, 2)
        Me.TLPanelSimulationRuntime.Controls.Add(Me.PalComboNoCPUs, 3, 2)
        Me.TLPanelSimulationRuntime.Controls.Add(Me.PalTextAutoMaximum, 3, 0)
        Me.TLPanelSimulationRuntime.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelSimulationRuntime.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelSimulationRuntime.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.TLPanelSimulationRuntime.Name = "TLPanelSimulationRuntime"
        Me.TLPanelSimulationRuntime.RowCount = 3
        Me.TLPanelSimulationRuntime.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelSimulationRuntime.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelSimulationRuntime.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelSimulationRuntime.Size = New System.Drawing.Size(403, 78)
        Me.TLPanelSimulationRuntime.TabIndex = 7
        '
        'PalLabelAutoMaximum
        '
        Me.PalLabelAutoMaximum.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalLabelAutoMaximum.Dock = System.Windows.Forms.DockStyle.Right
        Me.PalLabelAutoMaximum.Location = New System.Drawing.Point(263, 7)
        Me.PalLabelAutoMaximum.Margin = New System.Windows.Forms.Padding(3, 7, 3, 3)
        Me.PalLabelAutoMaximum.Name = "PalLabelAutoMaximum"
        Me.PalLabelAutoMaximum.Size = New System.Drawing.Size(58, 13)
        Me.PalLabelAutoMaximum.TabIndex = 11
        Me.PalLabelAutoMaximum.Text = "Ma&ximum of"
        '
        'DXComboNoSimulations
        '
        Me.DXComboNoSimulations.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXComboNoSimulations.Location = New System.Drawing.Point(163, 29)
        Me.DXComboNoSimulations.Name = "DXComboNoSimulations"
        Me.DXComboNoSimulations.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboNoSimulations.Size = New System.Drawing.Size(89, 20)
        Me.DXComboNoSimulations.TabIndex = 15
        '
        'DXComboNoIterations
        '
        Me.DXComboNoIterations.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXComboNoIterations.Location = New System.Drawing.Point(163, 3)
        Me.DXComboNoIterations.Name = "DXComboNoIterations"
        Me.DXComboNoIterations.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboNoIterations.Size = New System.Drawing.Size(89, 20)
        Me.DXComboNoIterations.TabIndex = 9
        '
        'PalTLPLabelNoIterations
        '
        Me.PalTLPLabelNoIterations.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelNoIterations.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelNoIterations.Location = New System.Drawing.Point(3, 8)
        Me.PalTLPLabelNoIterations.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.PalTLPLabelNoIterations.Name = "PalTLPLabelNoIterations"
        Me.PalTLPLabelNoIterations.Size = New System.Drawing.Size(100, 13)
        Me.PalTLPLabelNoIterations.TabIndex = 8
        Me.PalTLPLabelNoIterations.Text = "&Number of Iterations"
        '
        'PalTLPLabelNoSimulations
        '
        Me.PalTLPLabelNoSimulations.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelNoSimulations.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelNoSimulations.Location = New System.Drawing.Point(3, 34)
        Me.PalTLPLabelNoSimulations.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.PalTLPLabelNoSimulations.Name = "PalTLPLabelNoSimulations"
        Me.PalTLPLabelNoSimulations.Size = New System.Drawing.Size(106, 13)
        Me.PalTLPLabelNoSimulations.TabIndex = 14
        Me.PalTLPLabelNoSimulations.Text = "N&umber of Simulations"
        '
        'PalTLPLabelMultipleCpuSupport
        '
        Me.PalTLPLabelMultipleCpuSupport.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelMultipleCpuSupport.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelMultipleCpuSupport.Location = New System.Drawing.Point(3, 60)
        Me.PalTLPLabelMultipleCpuSupport.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.PalTLPLabelMultipleCpuSupport.Name = "PalTLPLabelMultipleCpuSupport"
        Me.PalTLPLabelMultipleCpuSupport.Size = New System.Drawing.Size(115, 13)
        Me.PalTLPLabelMultipleCpuSupport.TabIndex = 18
        Me.PalTLPLabelMultipleCpuSupport.Text = "Multi&ple CPU Simulations"
        '
        'DXComboMultipleCPUSupport
        '
        Me.DXComboMultipleCPUSupport.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXComboMultipleCPUSupport.Location = New System.Drawing.Point(163, 55)
        Me.DXComboMultipleCPUSupport.Name = "DXComboMultipleCPUSupport"
        Me.DXComboMultipleCPUSupport.Properties.AutoComplete = False
        Me.DXComboMultipleCPUSupport.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboMultipleCPUSupport.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXComboMultipleCPUSupport.Size = New System.Drawing.Size(89, 20)
        Me.DXComboMultipleCPUSupport.TabIndex = 19
        '
        'DXButtonSimulationNames
        '
        Me.DXButtonSimulationNames.AutoSize = True
        Me.DXButtonSimulationNames.AutoWidthInLayoutControl = True
        Me.TLPanelSimulationRuntime.SetColumnSpan(Me.DXButtonSimulationNames, 2)
        Me.DXButtonSimulationNames.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXButtonSimulationNames.Location = New System.Drawing.Point(258, 29)
        Me.DXButtonSimulationNames.Name = "DXButtonSimulationNames"
        Me.DXButtonSimulationNames.Size = New System.Drawing.Size(142, 20)
        Me.DXButtonSimulationNames.TabIndex = 17
        Me.DXButtonSimulationNames.Text = "Simulation Names..."
        '
        'PalTLPLabelNoCPUs
        '
        Me.PalTLPLabelNoCPUs.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelNoCPUs.Dock = System.Windows.Forms.DockStyle.Right
        Me.PalTLPLabelNoCPUs.Location = New System.Drawing.Point(285, 59)
        Me.PalTLPLabelNoCPUs.Margin = New System.Windows.Forms.Padding(3, 7, 3, 3)
        Me.PalTLPLabelNoCPUs.Name = "PalTLPLabelNoCPUs"
        Me.PalTLPLabelNoCPUs.Size = New System.Drawing.Size(36, 13)
        Me.PalTLPLabelNoCPUs.TabIndex = 21
        Me.PalTLPLabelNoCPUs.Text = "# CPUs"
        '
        'PalComboNoCPUs
        '
        Me.PalComboNoCPUs.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalComboNoCPUs.Location = New System.Drawing.Point(327, 55)
        Me.PalComboNoCPUs.Name = "PalComboNoCPUs"
        Me.PalComboNoCPUs.Properties.AutoComplete = False
        Me.PalComboNoCPUs.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboNoCPUs.Size = New System.Drawing.Size(73, 20)
        Me.PalComboNoCPUs.TabIndex = 22
        '
        'PalTextAutoMaximum
        '
        Me.PalTextAutoMaximum.Location = New System.Drawing.Point(327, 3)
        Me.PalTextAutoMaximum.Name = "PalTextAutoMaximum"
        Me.PalTextAutoMaximum.Size = New System.Drawing.Size(73, 20)
        Me.PalTextAutoMaximum.TabIndex = 12
        '
        'DXTabPageView
        '
        Me.DXTabPageView.Appearance.PageClient.BackColor = System.Drawing.SystemColors.Control
        Me.DXTabPageView.Appearance.PageClient.Options.UseBackColor = True
        Me.DXTabPageView.Controls.Add(Me.TLPanelView)
        Me.DXTabPageView.Name = "DXTabPageView"
        Me.DXTabPageView.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageView.Size = New System.Drawing.Size(431, 345)
        Me.DXTabPageView.Text = "View"
        '
        'TLPanelView
        '
        Me.TLPanelView.AutoSize = True
        Me.TLPanelView.ColumnCount = 1
        Me.TLPanelView.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelView.Controls.Add(Me.PalGroupDefaultResultsDisplay, 0, 0)
        Me.TLPanelView.Controls.Add(Me.PalGroupViewOptions, 0, 1)
        Me.TLPanelView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelView.Location = New System.Drawing.Point(5, 5)
        Me.TLPanelView.Name = "TLPanelView"
        Me.TLPanelView.RowCount = 2
        Me.TLPanelView.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelView.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelView.Size = New System.Drawing.Size(421, 335)
        Me.TLPanelView.TabIndex = 38
        '
        'PalGroupDefaultResultsDisplay
        '
        Me.PalGroupDefaultResultsDisplay.AutoSize = True
        Me.PalGroupDefaultResultsDisplay.CaptionImageOptions.Location = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupDefaultResultsDisplay.Controls.Add(Me.PalRadioGroupAutomaticResults)
        Me.PalGroupDefaultResultsDisplay.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupDefaultResultsDisplay.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupDefaultResultsDisplay.Location = New System.Drawing.Point(0, 8)
        Me.PalGroupDefaultResultsDisplay.Margin = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.PalGroupDefaultResultsDisplay.Name = "PalGroupDefaultResultsDisplay"
        Me.PalGroupDefaultResultsDisplay.Padding = New System.Windows.Forms.Padding(7, 0, 0, 0)
        Me.PalGroupDefaultResultsDisplay.Size = New System.Drawing.Size(421, 139)
        Me.PalGroupDefaultResultsDisplay.TabIndex = 39
        Me.PalGroupDefaultResultsDisplay.Text = "Automatic Results Display"
        '
        'PalRadioGroupAutomaticResults
        '
        Me.PalRadioGroupAutomaticResults.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalRadioGroupAutomaticResults.Location = New System.Drawing.Point(9, 23)
        Me.PalRadioGroupAutomaticResults.Margin = New System.Windows.Forms.Padding(0)
        Me.PalRadioGroupAutomaticResults.Name = "PalRadioGroupAutomaticResults"
        Me.PalRadioGroupAutomaticResults.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.PalRadioGroupAutomaticResults.Properties.Appearance.Options.UseBackColor = True
        Me.PalRadioGroupAutomaticResults.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PalRadioGroupAutomaticResults.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("OptionOutputGraph", "S&how Output Graph"), New DevExpress.XtraEditors.Controls.RadioGroupItem("OptionSummaryWindow", "Sh&ow Results Summary Window"), New DevExpress.XtraEditors.Controls.RadioGroupItem("OptionDemoMode", "&Demo Mode"), New DevExpress.XtraEditors.Controls.RadioGroupItem("OptionNone", "&None")})
        Me.PalRadioGroupAutomaticResults.Size = New System.Drawing.Size(410, 114)
        Me.PalRadioGroupAutomaticResults.TabIndex = 40
        '
        'PalGroupViewOptions
        '
        Me.PalGroupViewOptions.AutoSize = True
        Me.PalGroupViewOptions.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupViewOptions.CaptionImageOptions.Location = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupViewOptions.Controls.Add(Me.TLPanelViewOptions)
        Me.PalGroupViewOptions.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupViewOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupViewOptions.Location = New System.Drawing.Point(0, 157)
        Me.PalGroupViewOptions.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.PalGroupViewOptions.Name = "PalGroupViewOptions"
        Me.PalGroupViewOptions.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupViewOptions.Size = New System.Drawing.Size(421, 178)
        Me.PalGroupViewOptions.TabIndex = 41
        Me.PalGroupViewOptions.Text = "Options"
        '
        'TLPanelViewOptions
        '
        Me.TLPanelViewOptions.AutoSize = True
        Me.TLPanelViewOptions.ColumnCount = 3
        Me.TLPanelViewOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 203.0!))
        Me.TLPanelViewOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 69.0!))
        Me.TLPanelViewOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 139.0!))
        Me.TLPanelViewOptions.Controls.Add(Me.PalTLPCheckMinimizeExcel, 0, 0)
        Me.TLPanelViewOptions.Controls.Add(Me.PalTLPCheckShowSimulationProgressWindow, 0, 1)
        Me.TLPanelViewOptions.Controls.Add(Me.PalTLPCheckLiveUpdate, 0, 2)
        Me.TLPanelViewOptions.Controls.Add(Me.PalTLPCheckShowExcelRecalculations, 0, 3)
        Me.TLPanelViewOptions.Controls.Add(Me.PalTLPCheckPauseOnOutputErrors, 0, 4)
        Me.TLPanelViewOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelViewOptions.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelViewOptions.Name = "TLPanelViewOptions"
        Me.TLPanelViewOptions.RowCount = 5
        Me.TLPanelViewOptions.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelViewOptions.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelViewOptions.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelViewOptions.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelViewOptions.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelViewOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelViewOptions.Size = New System.Drawing.Size(403, 135)
        Me.TLPanelViewOptions.TabIndex = 42
        '
        'PalTLPCheckMinimizeExcel
        '
        Me.TLPanelViewOptions.SetColumnSpan(Me.PalTLPCheckMinimizeExcel, 3)
        Me.PalTLPCheckMinimizeExcel.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckMinimizeExcel.Location = New System.Drawing.Point(3, 4)
        Me.PalTLPCheckMinimizeExcel.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckMinimizeExcel.Name = "PalTLPCheckMinimizeExcel"
        Me.PalTLPCheckMinimizeExcel.Properties.Caption = "Minimi&ze Excel at Start of Simulation"
        Me.PalTLPCheckMinimizeExcel.Size = New System.Drawing.Size(405, 20)
        Me.PalTLPCheckMinimizeExcel.TabIndex = 43
        '
        'PalTLPCheckShowSimulationProgressWindow
        '
        Me.TLPanelViewOptions.SetColumnSpan(Me.PalTLPCheckShowSimulationProgressWindow, 3)
        Me.PalTLPCheckShowSimulationProgressWindow.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckShowSimulationProgressWindow.Location = New System.Drawing.Point(3, 31)
        Me.PalTLPCheckShowSimulationProgressWindow.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckShowSimulationProgressWindow.Name = "PalTLPCheckShowSimulationProgressWindow"
        Me.PalTLPCheckShowSimulationProgressWindow.Properties.Caption = "Show Simulation Progress Window"
        Me.PalTLPCheckShowSimulationProgressWindow.Size = New System.Drawing.Size(405, 20)
        Me.PalTLPCheckShowSimulationProgressWindow.TabIndex = 44
        '
        'PalTLPCheckLiveUpdate
        '
        Me.TLPanelViewOptions.SetColumnSpan(Me.PalTLPCheckLiveUpdate, 3)
        Me.PalTLPCheckLiveUpdate.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckLiveUpdate.Location = New System.Drawing.Point(3, 58)
        Me.PalTLPCheckLiveUpdate.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckLiveUpdate.Name = "PalTLPCheckLiveUpdate"
        Me.PalTLPCheckLiveUpdate.Properties.Caption = "&Update Results Windows During Simulation"
        Me.PalTLPCheckLiveUpdate.Size = New System.Drawing.Size(405, 20)
        Me.PalTLPCheckLiveUpdate.TabIndex = 45
        '
        'PalTLPCheckShowExcelRecalculations
        '
        Me.TLPanelViewOptions.SetColumnSpan(Me.PalTLPCheckShowExcelRecalculations, 3)
        Me.PalTLPCheckShowExcelRecalculations.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckShowExcelRecalculations.Location = New System.Drawing.Point(3, 85)
        Me.PalTLPCheckShowExcelRecalculations.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckShowExcelRecalculations.Name = "PalTLPCheckShowExcelRecalculations"
        Me.PalTLPCheckShowExcelRecalculations.Properties.Caption = "Sho&w Excel Recalculations"
        Me.PalTLPCheckShowExcelRecalculations.Size = New System.Drawing.Size(405, 20)
        Me.PalTLPCheckShowExcelRecalculations.TabIndex = 46
        '
        'PalTLPCheckPauseOnOutputErrors
        '
        Me.TLPanelViewOptions.SetColumnSpan(Me.PalTLPCheckPauseOnOutputErrors, 3)
        Me.PalTLPCheckPauseOnOutputErrors.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckPauseOnOutputErrors.Location = New System.Drawing.Point(3, 112)
        Me.PalTLPCheckPauseOnOutputErrors.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckPauseOnOutputErrors.Name = "PalTLPCheckPauseOnOutputErrors"
        Me.PalTLPCheckPauseOnOutputErrors.Properties.Caption = "&Pause on Output Errors"
        Me.PalTLPCheckPauseOnOutputErrors.Size = New System.Drawing.Size(405, 20)
        Me.PalTLPCheckPauseOnOutputErrors.TabIndex = 47
        '
        'DXTabPageSampling
        '
        Me.DXTabPageSampling.Appearance.PageClient.BackColor = System.Drawing.SystemColors.Control
        Me.DXTabPageSampling.Appearance.PageClient.Options.UseBackColor = True
        Me.DXTabPageSampling.Controls.Add(Me.TLPanelSampling)
        Me.DXTabPageSampling.Name = "DXTabPageSampling"
        Me.DXTabPageSampling.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageSampling.Size = New System.Drawing.Size(431, 345)
        Me.DXTabPageSampling.Text = "Sampling"
        '
        'TLPanelSampling
        '
        Me.TLPanelSampling.AutoSize = True
        Me.TLPanelSampling.ColumnCount = 1
        Me.TLPanelSampling.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelSampling.Controls.Add(Me.PalGroupRandomNumbers, 0, 0)
        Me.TLPanelSampling.Controls.Add(Me.PalGroupOtherSamplingOptions, 0, 1)
        Me.TLPanelSampling.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelSampling.Location = New System.Drawing.Point(5, 5)
        Me.TLPanelSampling.Name = "TLPanelSampling"
        Me.TLPanelSampling.RowCount = 2
        Me.TLPanelSampling.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelSampling.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelSampling.Size = New System.Drawing.Size(421, 335)
        Me.TLPanelSampling.TabIndex = 49
        '
        'PalGroupRandomNumbers
        '
        Me.PalGroupRandomNumbers.AutoSize = True
        Me.PalGroupRandomNumbers.CaptionImageOptions.Location = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupRandomNumbers.Controls.Add(Me.TLPanelRandomNumbers)
        Me.PalGroupRandomNumbers.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupRandomNumbers.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupRandomNumbers.Location = New System.Drawing.Point(0, 8)
        Me.PalGroupRandomNumbers.Margin = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.PalGroupRandomNumbers.Name = "PalGroupRandomNumbers"
        Me.PalGroupRandomNumbers.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupRandomNumbers.Size = New System.Drawing.Size(421, 139)
        Me.PalGroupRandomNumbers.TabIndex = 50
        Me.PalGroupRandomNumbers.Text = "Random Numbers"
        '
        'TLPanelRandomNumbers
        '
        Me.TLPanelRandomNumbers.AutoSize = True
        Me.TLPanelRandomNumbers.ColumnCount = 3
        Me.TLPanelRandomNumbers.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 45.40943!))
        Me.TLPanelRandomNumbers.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 36.22829!))
        Me.TLPanelRandomNumbers.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 18.61042!))
        Me.TLPanelRandomNumbers.Controls.Add(Me.PalTLPLabelSamplingType, 0, 0)
        Me.TLPanelRandomNumbers.Controls.Add(Me.PalTLPLabelRandomNumberGenerator, 0, 1)
        Me.TLPanelRandomNumbers.Controls.Add(Me.PalTLPLabelInitialSeed, 0, 2)
        Me.TLPanelRandomNumbers.Controls.Add(Me.PalTLPLabelSeedForMultipleSimulations, 0, 3)
        Me.TLPanelRandomNumbers.Controls.Add(Me.DXComboSamplingType, 1, 0)
        Me.TLPanelRandomNumbers.Controls.Add(Me.DXComboRandomNumberGenerator, 1, 1)
        Me.TLPanelRandomNumbers.Controls.Add(Me.DXComboInitialSeed, 1, 2)
        Me.TLPanelRandomNumbers.Controls.Add(Me.DXComboMultipleSimulationsSeed, 1, 3)
        Me.TLPanelRandomNumbers.Controls.Add(Me.DXTextInitialSeed, 2, 2)
        Me.TLPanelRandomNumbers.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelRandomNumbers.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelRandomNumbers.Name = "TLPanelRandomNumbers"
        Me.TLPanelRandomNumbers.RowCount = 4
        Me.TLPanelRandomNumbers.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelRandomNumbers.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelRandomNumbers.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelRandomNumbers.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelRandomNumbers.Size = New System.Drawing.Size(403, 104)
        Me.TLPanelRandomNumbers.TabIndex = 51
        '
        'PalTLPLabelSamplingType
        '
        Me.PalTLPLabelSamplingType.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelSamplingType.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelSamplingType.Location = New System.Drawing.Point(3, 8)
        Me.PalTLPLabelSamplingType.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.PalTLPLabelSamplingType.Name = "PalTLPLabelSamplingType"
        Me.PalTLPLabelSamplingType.Size = New System.Drawing.Size(69, 13)
        Me.PalTLPLabelSamplingType.TabIndex = 52
        Me.PalTLPLabelSamplingType.Text = "S&ampling Type"
        '
        'PalTLPLabelRandomNumberGenerator
        '
        Me.PalTLPLabelRandomNumberGenerator.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelRandomNumberGenerator.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelRandomNumberGenerator.Location = New System.Drawing.Point(3, 34)
        Me.PalTLPLabelRandomNumberGenerator.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.PalTLPLabelRandomNumberGenerator.Name = "PalTLPLabelRandomNumberGenerator"
        Me.PalTLPLabelRandomNumberGenerator.Size = New System.Drawing.Size(49, 13)
        Me.PalTLPLabelRandomNumberGenerator.TabIndex = 55
        Me.PalTLPLabelRandomNumberGenerator.Text = "G&enerator"
        '
        'PalTLPLabelInitialSeed
        '
        Me.PalTLPLabelInitialSeed.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelInitialSeed.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelInitialSeed.Location = New System.Drawing.Point(3, 60)
        Me.PalTLPLabelInitialSeed.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.PalTLPLabelInitialSeed.Name = "PalTLPLabelInitialSeed"
        Me.PalTLPLabelInitialSeed.Size = New System.Drawing.Size(53, 13)
        Me.PalTLPLabelInitialSeed.TabIndex = 58
        Me.PalTLPLabelInitialSeed.Text = "I&nitial Seed"
        '
        'PalTLPLabelSeedForMultipleSimulations
        '
        Me.PalTLPLabelSeedForMultipleSimulations.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelSeedForMultipleSimulations.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelSeedForMultipleSimulations.Location = New System.Drawing.Point(3, 86)
        Me.PalTLPLabelSeedForMultipleSimulations.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.PalTLPLabelSeedForMultipleSimulations.Name = "PalTLPLabelSeedForMultipleSimulations"
        Me.PalTLPLabelSeedForMultipleSimulations.Size = New System.Drawing.Size(92, 13)
        Me.PalTLPLabelSeedForMultipleSimulations.TabIndex = 63
        Me.PalTLPLabelSeedForMultipleSimulations.Text = "M&ultiple Simulations"
        '
        'DXComboSamplingType
        '
        Me.TLPanelRandomNumbers.SetColumnSpan(Me.DXComboSamplingType, 2)
        Me.DXComboSamplingType.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXComboSamplingType.Location = New System.Drawing.Point(185, 3)
        Me.DXComboSamplingType.Name = "DXComboSamplingType"
        Me.DXComboSamplingType.Properties.AutoComplete = False
        Me.DXComboSamplingType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboSamplingType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXComboSamplingType.Size = New System.Drawing.Size(215, 20)
        Me.DXComboSamplingType.TabIndex = 53
        '
        'DXComboRandomNumberGenerator
        '
        Me.TLPanelRandomNumbers.SetColumnSpan(Me.DXComboRandomNumberGenerator, 2)
        Me.DXComboRandomNumberGenerator.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXComboRandomNumberGenerator.Location = New System.Drawing.Point(185, 29)
        Me.DXComboRandomNumberGenerator.Name = "DXComboRandomNumberGenerator"
        Me.DXComboRandomNumberGenerator.Properties.AutoComplete = False
        Me.DXComboRandomNumberGenerator.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboRandomNumberGenerator.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXComboRandomNumberGenerator.Size = New System.Drawing.Size(215, 20)
        Me.DXComboRandomNumberGenerator.TabIndex = 56
        '
        'DXComboInitialSeed
        '
        Me.DXComboInitialSeed.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXComboInitialSeed.Location = New System.Drawing.Point(185, 55)
        Me.DXComboInitialSeed.Name = "DXComboInitialSeed"
        Me.DXComboInitialSeed.Properties.AutoComplete = False
        Me.DXComboInitialSeed.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboInitialSeed.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXComboInitialSeed.Size = New System.Drawing.Size(139, 20)
        Me.DXComboInitialSeed.TabIndex = 59
        '
        'DXComboMultipleSimulationsSeed
        '
        Me.TLPanelRandomNumbers.SetColumnSpan(Me.DXComboMultipleSimulationsSeed, 2)
        Me.DXComboMultipleSimulationsSeed.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXComboMultipleSimulationsSeed.Location = New System.Drawing.Point(185, 81)
        Me.DXComboMultipleSimulationsSeed.Name = "DXComboMultipleSimulationsSeed"
        Me.DXComboMultipleSimulationsSeed.Properties.AutoComplete = False
        Me.DXComboMultipleSimulationsSeed.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboMultipleSimulationsSeed.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXComboMultipleSimulationsSeed.Size = New System.Drawing.Size(215, 20)
        Me.DXComboMultipleSimulationsSeed.TabIndex = 64
        '
        'DXTextInitialSeed
        '
        Me.DXTextInitialSeed.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXTextInitialSeed.Location = New System.Drawing.Point(330, 55)
        Me.DXTextInitialSeed.Name = "DXTextInitialSeed"
        Me.DXTextInitialSeed.Size = New System.Drawing.Size(70, 20)
        Me.DXTextInitialSeed.TabIndex = 61
        '
        'PalGroupOtherSamplingOptions
        '
        Me.PalGroupOtherSamplingOptions.AutoSize = True
        Me.PalGroupOtherSamplingOptions.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupOtherSamplingOptions.CaptionImageOptions.Location = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupOtherSamplingOptions.Controls.Add(Me.TLPanelOtherSamplingOptions)
        Me.PalGroupOtherSamplingOptions.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupOtherSamplingOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupOtherSamplingOptions.Location = New System.Drawing.Point(0, 157)
        Me.PalGroupOtherSamplingOptions.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.PalGroupOtherSamplingOptions.Name = "PalGroupOtherSamplingOptions"
        Me.PalGroupOtherSamplingOptions.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupOtherSamplingOptions.Size = New System.Drawing.Size(421, 178)
        Me.PalGroupOtherSamplingOptions.TabIndex = 66
        Me.PalGroupOtherSamplingOptions.Text = "Other Options"
        '
        'TLPanelOtherSamplingOptions
        '
        Me.TLPanelOtherSamplingOptions.AutoSize = True
        Me.TLPanelOtherSamplingOptions.ColumnCount = 2
        Me.TLPanelOtherSamplingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 45.16129!))
        Me.TLPanelOtherSamplingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 54.83871!))
        Me.TLPanelOtherSamplingOptions.Controls.Add(Me.DXComboCorrelations, 1, 4)
        Me.TLPanelOtherSamplingOptions.Controls.Add(Me.PalTLPLabelCorrelations, 0, 4)
        Me.TLPanelOtherSamplingOptions.Controls.Add(Me.PalTLPLabelCollectDistributionSamples, 0, 0)
        Me.TLPanelOtherSamplingOptions.Controls.Add(Me.PalTLPLabelSmartSensitivityAnalysis, 0, 1)
        Me.TLPanelOtherSamplingOptions.Controls.Add(Me.PalTLPLabelUpdateStatisticFunctions, 0, 2)
        Me.TLPanelOtherSamplingOptions.Controls.Add(Me.DXComboCollectDistributionSamples, 1, 0)
        Me.TLPanelOtherSamplingOptions.Controls.Add(Me.DXComboSmartSensitivityAnalysis, 1, 1)
        Me.TLPanelOtherSamplingOptions.Controls.Add(Me.DXComboUpdateStatisticFunctions, 1, 2)
        Me.TLPanelOtherSamplingOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelOtherSamplingOptions.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelOtherSamplingOptions.Name = "TLPanelOtherSamplingOptions"
        Me.TLPanelOtherSamplingOptions.RowCount = 5
        Me.TLPanelOtherSamplingOptions.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelOtherSamplingOptions.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelOtherSamplingOptions.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelOtherSamplingOptions.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelOtherSamplingOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelOtherSamplingOptions.Size = New System.Drawing.Size(403, 104)
        Me.TLPanelOtherSamplingOptions.TabIndex = 67
        '
        'DXComboCorrelations
        '
        Me.DXComboCorrelations.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXComboCorrelations.Location = New System.Drawing.Point(184, 81)
        Me.DXComboCorrelations.Name = "DXComboCorrelations"
        Me.DXComboCorrelations.Properties.AutoComplete = False
        Me.DXComboCorrelations.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboCorrelations.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXComboCorrelations.Size = New System.Drawing.Size(216, 20)
        Me.DXComboCorrelations.TabIndex = 78
        '
        'PalTLPLabelCorrelations
        '
        Me.PalTLPLabelCorrelations.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelCorrelations.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelCorrelations.Location = New System.Drawing.Point(3, 86)
        Me.PalTLPLabelCorrelations.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.PalTLPLabelCorrelations.Name = "PalTLPLabelCorrelations"
        Me.PalTLPLabelCorrelations.Size = New System.Drawing.Size(58, 13)
        Me.PalTLPLabelCorrelations.TabIndex = 77
        Me.PalTLPLabelCorrelations.Text = "Correlations"
        '
        'PalTLPLabelCollectDistributionSamples
        '
        Me.PalTLPLabelCollectDistributionSamples.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelCollectDistributionSamples.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelCollectDistributionSamples.Location = New System.Drawing.Point(3, 8)
        Me.PalTLPLabelCollectDistributionSamples.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.PalTLPLabelCollectDistributionSamples.Name = "PalTLPLabelCollectDistributionSamples"
        Me.PalTLPLabelCollectDistributionSamples.Size = New System.Drawing.Size(131, 13)
        Me.PalTLPLabelCollectDistributionSamples.TabIndex = 68
        Me.PalTLPLabelCollectDistributionSamples.Text = "&Collect Distribution Samples"
        '
        'PalTLPLabelSmartSensitivityAnalysis
        '
        Me.PalTLPLabelSmartSensitivityAnalysis.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelSmartSensitivityAnalysis.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelSmartSensitivityAnalysis.Location = New System.Drawing.Point(3, 34)
        Me.PalTLPLabelSmartSensitivityAnalysis.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.PalTLPLabelSmartSensitivityAnalysis.Name = "PalTLPLabelSmartSensitivityAnalysis"
        Me.PalTLPLabelSmartSensitivityAnalysis.Size = New System.Drawing.Size(122, 13)
        Me.PalTLPLabelSmartSensitivityAnalysis.TabIndex = 71
        Me.PalTLPLabelSmartSensitivityAnalysis.Text = "Sma&rt Sensitivity Analysis"
        '
        'PalTLPLabelUpdateStatisticFunctions
        '
        Me.PalTLPLabelUpdateStatisticFunctions.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelUpdateStatisticFunctions.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelUpdateStatisticFunctions.Location = New System.Drawing.Point(3, 60)
        Me.PalTLPLabelUpdateStatisticFunctions.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.PalTLPLabelUpdateStatisticFunctions.Name = "PalTLPLabelUpdateStatisticFunctions"
        Me.PalTLPLabelUpdateStatisticFunctions.Size = New System.Drawing.Size(125, 13)
        Me.PalTLPLabelUpdateStatisticFunctions.TabIndex = 74
        Me.PalTLPLabelUpdateStatisticFunctions.Text = "U&pdate Statistic Functions"
        '
        'DXComboCollectDistributionSamples
        '
        Me.DXComboCollectDistributionSamples.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXComboCollectDistributionSamples.Location = New System.Drawing.Point(184, 3)
        Me.DXComboCollectDistributionSamples.Name = "DXComboCollectDistributionSamples"
        Me.DXComboCollectDistributionSamples.Properties.AutoComplete = False
        Me.DXComboCollectDistributionSamples.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboCollectDistributionSamples.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXComboCollectDistributionSamples.Size = New System.Drawing.Size(216, 20)
        Me.DXComboCollectDistributionSamples.TabIndex = 69
        '
        'DXComboSmartSensitivityAnalysis
        '
        Me.DXComboSmartSensitivityAnalysis.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXComboSmartSensitivityAnalysis.Location = New System.Drawing.Point(184, 29)
        Me.DXComboSmartSensitivityAnalysis.Name = "DXComboSmartSensitivityAnalysis"
        Me.DXComboSmartSensitivityAnalysis.Properties.AutoComplete = False
        Me.DXComboSmartSensitivityAnalysis.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboSmartSensitivityAnalysis.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXComboSmartSensitivityAnalysis.Size = New System.Drawing.Size(216, 20)
        Me.DXComboSmartSensitivityAnalysis.TabIndex = 72
        '
        'DXComboUpdateStatisticFunctions
        '
        Me.DXComboUpdateStatisticFunctions.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXComboUpdateStatisticFunctions.Location = New System.Drawing.Point(184, 55)
        Me.DXComboUpdateStatisticFunctions.Name = "DXComboUpdateStatisticFunctions"
        Me.DXComboUpdateStatisticFunctions.Properties.AutoComplete = False
        Me.DXComboUpdateStatisticFunctions.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboUpdateStatisticFunctions.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXComboUpdateStatisticFunctions.Size = New System.Drawing.Size(216, 20)
        Me.DXComboUpdateStatisticFunctions.TabIndex = 75
        '
        'DXTabPageMacros
        '
        Me.DXTabPageMacros.Appearance.PageClient.BackColor = System.Drawing.SystemColors.Control
        Me.DXTabPageMacros.Appearance.PageClient.Options.UseBackColor = True
        Me.DXTabPageMacros.Controls.Add(Me.TLPanelMacros)
        Me.DXTabPageMacros.Name = "DXTabPageMacros"
        Me.DXTabPageMacros.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageMacros.Size = New System.Drawing.Size(431, 345)
        Me.DXTabPageMacros.Text = "Macros"
        '
        'TLPanelMacros
        '
        Me.TLPanelMacros.AutoSize = True
        Me.TLPanelMacros.ColumnCount = 1
        Me.TLPanelMacros.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelMacros.Controls.Add(Me.PalGroupRunDuringSimulation, 0, 0)
        Me.TLPanelMacros.Controls.Add(Me.DXPanelMacros, 0, 1)
        Me.TLPanelMacros.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelMacros.Location = New System.Drawing.Point(5, 5)
        Me.TLPanelMacros.Name = "TLPanelMacros"
        Me.TLPanelMacros.RowCount = 2
        Me.TLPanelMacros.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelMacros.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelMacros.Size = New System.Drawing.Size(421, 335)
        Me.TLPanelMacros.TabIndex = 81
        '
        'PalGroupRunDuringSimulation
        '
        Me.PalGroupRunDuringSimulation.CaptionImageOptions.Location = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupRunDuringSimulation.Controls.Add(Me.TLPanelMacroMode)
        Me.PalGroupRunDuringSimulation.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupRunDuringSimulation.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupRunDuringSimulation.Location = New System.Drawing.Point(0, 8)
        Me.PalGroupRunDuringSimulation.Margin = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.PalGroupRunDuringSimulation.Name = "PalGroupRunDuringSimulation"
        Me.PalGroupRunDuringSimulation.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupRunDuringSimulation.Size = New System.Drawing.Size(421, 83)
        Me.PalGroupRunDuringSimulation.TabIndex = 82
        Me.PalGroupRunDuringSimulation.Text = "Run During Simulation"
        '
        'TLPanelMacroMode
        '
        Me.TLPanelMacroMode.AutoSize = True
        Me.TLPanelMacroMode.ColumnCount = 2
        Me.TLPanelMacroMode.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 46.21212!))
        Me.TLPanelMacroMode.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 53.78788!))
        Me.TLPanelMacroMode.Controls.Add(Me.DXComboExcelTool, 1, 1)
        Me.TLPanelMacroMode.Controls.Add(Me.DXCheckEditVBAMacros, 0, 0)
        Me.TLPanelMacroMode.Controls.Add(Me.DXCheckEditExcelTool, 0, 1)
        Me.TLPanelMacroMode.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelMacroMode.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelMacroMode.Name = "TLPanelMacroMode"
        Me.TLPanelMacroMode.RowCount = 2
        Me.TLPanelMacroMode.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelMacroMode.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelMacroMode.Size = New System.Drawing.Size(403, 52)
        Me.TLPanelMacroMode.TabIndex = 83
        '
        'DXComboExcelTool
        '
        Me.DXComboExcelTool.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXComboExcelTool.Location = New System.Drawing.Point(189, 29)
        Me.DXComboExcelTool.Name = "DXComboExcelTool"
        Me.DXComboExcelTool.Properties.AutoComplete = False
        Me.DXComboExcelTool.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboExcelTool.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXComboExcelTool.Size = New System.Drawing.Size(211, 20)
        Me.DXComboExcelTool.TabIndex = 86
        '
        'DXCheckEditVBAMacros
        '
        Me.DXCheckEditVBAMacros.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXCheckEditVBAMacros.Location = New System.Drawing.Point(3, 3)
        Me.DXCheckEditVBAMacros.Name = "DXCheckEditVBAMacros"
        Me.DXCheckEditVBAMacros.Properties.Caption = "VBA Macros"
        Me.DXCheckEditVBAMacros.Properties.CheckStyle = CType(DevExpress.XtraEditors.Controls.CheckStyles.Radio, DevExpress.XtraEditors.Controls.CheckStyles)
        Me.DXCheckEditVBAMacros.Size = New System.Drawing.Size(180, 20)
        Me.DXCheckEditVBAMacros.TabIndex = 84
        '
        'DXCheckEditExcelTool
        '
        Me.DXCheckEditExcelTool.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXCheckEditExcelTool.Location = New System.Drawing.Point(3, 29)
        Me.DXCheckEditExcelTool.Name = "DXCheckEditExcelTool"
        Me.DXCheckEditExcelTool.Properties.Caption = "Excel Tool"
        Me.DXCheckEditExcelTool.Properties.CheckStyle = CType(DevExpress.XtraEditors.Controls.CheckStyles.Radio, DevExpress.XtraEditors.Controls.CheckStyles)
        Me.DXCheckEditExcelTool.Size = New System.Drawing.Size(180, 20)
        Me.DXCheckEditExcelTool.TabIndex = 85
        '
        'DXPanelMacros
        '
        Me.DXPanelMacros.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelMacros.Controls.Add(Me.DXPanelVBAMacros)
        Me.DXPanelMacros.Controls.Add(Me.DXPanelExcelTool)
        Me.DXPanelMacros.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXPanelMacros.Location = New System.Drawing.Point(0, 91)
        Me.DXPanelMacros.Margin = New System.Windows.Forms.Padding(0)
        Me.DXPanelMacros.Name = "DXPanelMacros"
        Me.DXPanelMacros.Size = New System.Drawing.Size(421, 378)
        Me.DXPanelMacros.TabIndex = 88
        '
        'DXPanelVBAMacros
        '
        Me.DXPanelVBAMacros.AutoSize = True
        Me.DXPanelVBAMacros.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelVBAMacros.Controls.Add(Me.TLPanelVBAMacros)
        Me.DXPanelVBAMacros.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXPanelVBAMacros.Location = New System.Drawing.Point(0, 0)
        Me.DXPanelVBAMacros.Margin = New System.Windows.Forms.Padding(0)
        Me.DXPanelVBAMacros.Name = "DXPanelVBAMacros"
        Me.DXPanelVBAMacros.Size = New System.Drawing.Size(421, 378)
        Me.DXPanelVBAMacros.TabIndex = 89
        '
        'TLPanelVBAMacros
        '
        Me.TLPanelVBAMacros.AutoSize = True
        Me.TLPanelVBAMacros.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelVBAMacros.ColumnCount = 1
        Me.TLPanelVBAMacros.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelVBAMacros.Controls.Add(Me.PalGroupMacroAdditionalCalculations, 0, 1)
        Me.TLPanelVBAMacros.Controls.Add(Me.PalGroupMacros, 0, 0)
        Me.TLPanelVBAMacros.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelVBAMacros.Location = New System.Drawing.Point(0, 0)
        Me.TLPanelVBAMacros.Margin = New System.Windows.Forms.Padding(0)
        Me.TLPanelVBAMacros.Name = "TLPanelVBAMacros"
        Me.TLPanelVBAMacros.RowCount = 2
        Me.TLPanelVBAMacros.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelVBAMacros.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelVBAMacros.Size = New System.Drawing.Size(421, 252)
        Me.TLPanelVBAMacros.TabIndex = 90
        '
        'PalGroupMacroAdditionalCalculations
        '
        Me.PalGroupMacroAdditionalCalculations.AutoSize = True
        Me.PalGroupMacroAdditionalCalculations.CaptionImageOptions.Location = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupMacroAdditionalCalculations.Controls.Add(Me.TLPanelMacroAdditionalCalculations)
        Me.PalGroupMacroAdditionalCalculations.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupMacroAdditionalCalculations.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupMacroAdditionalCalculations.Location = New System.Drawing.Point(0, 163)
        Me.PalGroupMacroAdditionalCalculations.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.PalGroupMacroAdditionalCalculations.Name = "PalGroupMacroAdditionalCalculations"
        Me.PalGroupMacroAdditionalCalculations.Padding = New System.Windows.Forms.Padding(7, 0, 0, 0)
        Me.PalGroupMacroAdditionalCalculations.Size = New System.Drawing.Size(421, 89)
        Me.PalGroupMacroAdditionalCalculations.TabIndex = 105
        Me.PalGroupMacroAdditionalCalculations.Text = "If Excel Recalculations Occur during Macros, Distributions Return"
        '
        'TLPanelMacroAdditionalCalculations
        '
        Me.TLPanelMacroAdditionalCalculations.AutoSize = True
        Me.TLPanelMacroAdditionalCalculations.ColumnCount = 1
        Me.TLPanelMacroAdditionalCalculations.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelMacroAdditionalCalculations.Controls.Add(Me.PalRadioGroupMacroAdditionalCalculations, 0, 0)
        Me.TLPanelMacroAdditionalCalculations.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelMacroAdditionalCalculations.Location = New System.Drawing.Point(9, 23)
        Me.TLPanelMacroAdditionalCalculations.Name = "TLPanelMacroAdditionalCalculations"
        Me.TLPanelMacroAdditionalCalculations.RowCount = 2
        Me.TLPanelMacroAdditionalCalculations.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelMacroAdditionalCalculations.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelMacroAdditionalCalculations.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelMacroAdditionalCalculations.Size = New System.Drawing.Size(410, 64)
        Me.TLPanelMacroAdditionalCalculations.TabIndex = 106
        '
        'PalRadioGroupMacroAdditionalCalculations
        '
        Me.PalRadioGroupMacroAdditionalCalculations.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalRadioGroupMacroAdditionalCalculations.Location = New System.Drawing.Point(0, 3)
        Me.PalRadioGroupMacroAdditionalCalculations.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.PalRadioGroupMacroAdditionalCalculations.Name = "PalRadioGroupMacroAdditionalCalculations"
        Me.PalRadioGroupMacroAdditionalCalculations.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.PalRadioGroupMacroAdditionalCalculations.Properties.Appearance.Options.UseBackColor = True
        Me.PalRadioGroupMacroAdditionalCalculations.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PalRadioGroupMacroAdditionalCalculations.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("OptionMacroChangingSamples", "Different Samples Each Recalculation"), New DevExpress.XtraEditors.Controls.RadioGroupItem("OptionMacroFixedSamples", "Fixed Samples")})
        Me.PalRadioGroupMacroAdditionalCalculations.Size = New System.Drawing.Size(407, 58)
        Me.PalRadioGroupMacroAdditionalCalculations.TabIndex = 107
        '
        'PalGroupMacros
        '
        Me.PalGroupMacros.AutoSize = True
        Me.PalGroupMacros.CaptionImageOptions.Location = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupMacros.Controls.Add(Me.TLPanelRunMacro)
        Me.PalGroupMacros.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupMacros.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupMacros.Location = New System.Drawing.Point(0, 10)
        Me.PalGroupMacros.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.PalGroupMacros.Name = "PalGroupMacros"
        Me.PalGroupMacros.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupMacros.Size = New System.Drawing.Size(421, 143)
        Me.PalGroupMacros.TabIndex = 91
        Me.PalGroupMacros.Text = "Run an Excel Macro"
        '
        'TLPanelRunMacro
        '
        Me.TLPanelRunMacro.AutoSize = True
        Me.TLPanelRunMacro.ColumnCount = 2
        Me.TLPanelRunMacro.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 46.56863!))
        Me.TLPanelRunMacro.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 53.43137!))
        Me.TLPanelRunMacro.Controls.Add(Me.PalTLPCheckMacroBeforeSimulation, 0, 0)
        Me.TLPanelRunMacro.Controls.Add(Me.PalTLPCheckMacroBeforeRecalc, 0, 1)
        Me.TLPanelRunMacro.Controls.Add(Me.PalTLPCheckMacroAfterRecalc, 0, 2)
        Me.TLPanelRunMacro.Controls.Add(Me.PalTLPCheckMacroAfterSimulation, 0, 3)
        Me.TLPanelRunMacro.Controls.Add(Me.DXTextMacroBeforeSimulation, 1, 0)
        Me.TLPanelRunMacro.Controls.Add(Me.DXTextMacroBeforeRecalc, 1, 1)
        Me.TLPanelRunMacro.Controls.Add(Me.DXTextMacroAfterRecalc, 1, 2)
        Me.TLPanelRunMacro.Controls.Add(Me.DXTextMacroAfterSimulation, 1, 3)
        Me.TLPanelRunMacro.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelRunMacro.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelRunMacro.Name = "TLPanelRunMacro"
        Me.TLPanelRunMacro.RowCount = 4
        Me.TLPanelRunMacro.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelRunMacro.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelRunMacro.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelRunMacro.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelRunMacro.Size = New System.Drawing.Size(403, 108)
        Me.TLPanelRunMacro.TabIndex = 92
        '
        'PalTLPCheckMacroBeforeSimulation
        '
        Me.PalTLPCheckMacroBeforeSimulation.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckMacroBeforeSimulation.Location = New System.Drawing.Point(3, 4)
        Me.PalTLPCheckMacroBeforeSimulation.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckMacroBeforeSimulation.Name = "PalTLPCheckMacroBeforeSimulation"
        Me.PalTLPCheckMacroBeforeSimulation.Properties.Caption = "&Before Each Simulation"
        Me.PalTLPCheckMacroBeforeSimulation.Size = New System.Drawing.Size(181, 20)
        Me.PalTLPCheckMacroBeforeSimulation.TabIndex = 93
        '
        'PalTLPCheckMacroBeforeRecalc
        '
        Me.PalTLPCheckMacroBeforeRecalc.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckMacroBeforeRecalc.Location = New System.Drawing.Point(3, 31)
        Me.PalTLPCheckMacroBeforeRecalc.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckMacroBeforeRecalc.Name = "PalTLPCheckMacroBeforeRecalc"
        Me.PalTLPCheckMacroBeforeRecalc.Properties.Caption = "B&efore Each Iterations's Recalc"
        Me.PalTLPCheckMacroBeforeRecalc.Size = New System.Drawing.Size(181, 20)
        Me.PalTLPCheckMacroBeforeRecalc.TabIndex = 96
        '
        'PalTLPCheckMacroAfterRecalc
        '
        Me.PalTLPCheckMacroAfterRecalc.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckMacroAfterRecalc.Location = New System.Drawing.Point(3, 58)
        Me.PalTLPCheckMacroAfterRecalc.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckMacroAfterRecalc.Name = "PalTLPCheckMacroAfterRecalc"
        Me.PalTLPCheckMacroAfterRecalc.Properties.Caption = "&After Each Iteration's Recalc"
        Me.PalTLPCheckMacroAfterRecalc.Size = New System.Drawing.Size(181, 20)
        Me.PalTLPCheckMacroAfterRecalc.TabIndex = 99
        '
        'PalTLPCheckMacroAfterSimulation
        '
        Me.PalTLPCheckMacroAfterSimulation.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckMacroAfterSimulation.Location = New System.Drawing.Point(3, 85)
        Me.PalTLPCheckMacroAfterSimulation.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckMacroAfterSimulation.Name = "PalTLPCheckMacroAfterSimulation"
        Me.PalTLPCheckMacroAfterSimulation.Properties.Caption = "A&fter Each Simulation"
        Me.PalTLPCheckMacroAfterSimulation.Size = New System.Drawing.Size(181, 20)
        Me.PalTLPCheckMacroAfterSimulation.TabIndex = 102
        '
        'DXTextMacroBeforeSimulation
        '
        Me.DXTextMacroBeforeSimulation.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXTextMacroBeforeSimulation.Location = New System.Drawing.Point(190, 3)
        Me.DXTextMacroBeforeSimulation.Name = "DXTextMacroBeforeSimulation"
        Me.DXTextMacroBeforeSimulation.Size = New System.Drawing.Size(210, 20)
        Me.DXTextMacroBeforeSimulation.TabIndex = 94
        '
        'DXTextMacroBeforeRecalc
        '
        Me.DXTextMacroBeforeRecalc.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXTextMacroBeforeRecalc.Location = New System.Drawing.Point(190, 30)
        Me.DXTextMacroBeforeRecalc.Name = "DXTextMacroBeforeRecalc"
        Me.DXTextMacroBeforeRecalc.Size = New System.Drawing.Size(210, 20)
        Me.DXTextMacroBeforeRecalc.TabIndex = 97
        '
        'DXTextMacroAfterRecalc
        '
        Me.DXTextMacroAfterRecalc.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXTextMacroAfterRecalc.Location = New System.Drawing.Point(190, 57)
        Me.DXTextMacroAfterRecalc.Name = "DXTextMacroAfterRecalc"
        Me.DXTextMacroAfterRecalc.Size = New System.Drawing.Size(210, 20)
        Me.DXTextMacroAfterRecalc.TabIndex = 100
        '
        'DXTextMacroAfterSimulation
        '
        Me.DXTextMacroAfterSimulation.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXTextMacroAfterSimulation.Location = New System.Drawing.Point(190, 84)
        Me.DXTextMacroAfterSimulation.Name = "DXTextMacroAfterSimulation"
        Me.DXTextMacroAfterSimulation.Size = New System.Drawing.Size(210, 20)
        Me.DXTextMacroAfterSimulation.TabIndex = 103
        '
        'DXPanelExcelTool
        '
        Me.DXPanelExcelTool.AutoSize = True
        Me.DXPanelExcelTool.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.DXPanelExcelTool.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelExcelTool.Controls.Add(Me.TLPanelExcelTool)
        Me.DXPanelExcelTool.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXPanelExcelTool.Location = New System.Drawing.Point(0, 0)
        Me.DXPanelExcelTool.Margin = New System.Windows.Forms.Padding(0)
        Me.DXPanelExcelTool.Name = "DXPanelExcelTool"
        Me.DXPanelExcelTool.Size = New System.Drawing.Size(421, 378)
        Me.DXPanelExcelTool.TabIndex = 108
        '
        'TLPanelExcelTool
        '
        Me.TLPanelExcelTool.AutoSize = True
        Me.TLPanelExcelTool.ColumnCount = 1
        Me.TLPanelExcelTool.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelExcelTool.Controls.Add(Me.PalGroupExcelTool, 0, 0)
        Me.TLPanelExcelTool.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelExcelTool.Location = New System.Drawing.Point(0, 0)
        Me.TLPanelExcelTool.Margin = New System.Windows.Forms.Padding(0)
        Me.TLPanelExcelTool.Name = "TLPanelExcelTool"
        Me.TLPanelExcelTool.RowCount = 2
        Me.TLPanelExcelTool.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelExcelTool.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelExcelTool.Size = New System.Drawing.Size(421, 185)
        Me.TLPanelExcelTool.TabIndex = 109
        '
        'PalGroupExcelTool
        '
        Me.PalGroupExcelTool.AutoSize = True
        Me.PalGroupExcelTool.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupExcelTool.CaptionImageOptions.Location = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupExcelTool.Controls.Add(Me.TLPanelGoalSeekTool)
        Me.PalGroupExcelTool.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupExcelTool.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupExcelTool.Location = New System.Drawing.Point(0, 10)
        Me.PalGroupExcelTool.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.PalGroupExcelTool.Name = "PalGroupExcelTool"
        Me.PalGroupExcelTool.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupExcelTool.Size = New System.Drawing.Size(421, 175)
        Me.PalGroupExcelTool.TabIndex = 110
        Me.PalGroupExcelTool.Text = "Goal Seek Tool"
        '
        'TLPanelGoalSeekTool
        '
        Me.TLPanelGoalSeekTool.AutoSize = True
        Me.TLPanelGoalSeekTool.ColumnCount = 2
        Me.TLPanelGoalSeekTool.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TLPanelGoalSeekTool.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelGoalSeekTool.Controls.Add(Me.PalTLPLabelExcelToolTargetCell, 0, 2)
        Me.TLPanelGoalSeekTool.Controls.Add(Me.PalTLPLabelExcelToolValue, 0, 3)
        Me.TLPanelGoalSeekTool.Controls.Add(Me.PalTLPLabelExcelToolChangeCell, 0, 4)
        Me.TLPanelGoalSeekTool.Controls.Add(Me.PalRangeSelectorExcelToolTargetCell, 1, 2)
        Me.TLPanelGoalSeekTool.Controls.Add(Me.PalRangeSelectorExcelToolChangeCell, 1, 4)
        Me.TLPanelGoalSeekTool.Controls.Add(Me.DXTextExcelToolValue, 1, 3)
        Me.TLPanelGoalSeekTool.Controls.Add(Me.DXLabelExcelToolDescription, 0, 0)
        Me.TLPanelGoalSeekTool.Controls.Add(Me.DXSeparatorExcelTool, 0, 1)
        Me.TLPanelGoalSeekTool.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelGoalSeekTool.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelGoalSeekTool.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.TLPanelGoalSeekTool.Name = "TLPanelGoalSeekTool"
        Me.TLPanelGoalSeekTool.RowCount = 5
        Me.TLPanelGoalSeekTool.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 55.0!))
        Me.TLPanelGoalSeekTool.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelGoalSeekTool.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelGoalSeekTool.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelGoalSeekTool.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelGoalSeekTool.Size = New System.Drawing.Size(403, 140)
        Me.TLPanelGoalSeekTool.TabIndex = 111
        '
        'PalTLPLabelExcelToolTargetCell
        '
        Me.PalTLPLabelExcelToolTargetCell.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelExcelToolTargetCell.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPLabelExcelToolTargetCell.Location = New System.Drawing.Point(3, 68)
        Me.PalTLPLabelExcelToolTargetCell.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelExcelToolTargetCell.Name = "PalTLPLabelExcelToolTargetCell"
        Me.PalTLPLabelExcelToolTargetCell.Size = New System.Drawing.Size(80, 17)
        Me.PalTLPLabelExcelToolTargetCell.TabIndex = 114
        Me.PalTLPLabelExcelToolTargetCell.Text = "Set Cell"
        '
        'PalTLPLabelExcelToolValue
        '
        Me.PalTLPLabelExcelToolValue.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelExcelToolValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPLabelExcelToolValue.Location = New System.Drawing.Point(3, 94)
        Me.PalTLPLabelExcelToolValue.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelExcelToolValue.Name = "PalTLPLabelExcelToolValue"
        Me.PalTLPLabelExcelToolValue.Size = New System.Drawing.Size(80, 17)
        Me.PalTLPLabelExcelToolValue.TabIndex = 116
        Me.PalTLPLabelExcelToolValue.Text = "To Value"
        '
        'PalTLPLabelExcelToolChangeCell
        '
        Me.PalTLPLabelExcelToolChangeCell.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelExcelToolChangeCell.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPLabelExcelToolChangeCell.Location = New System.Drawing.Point(3, 120)
        Me.PalTLPLabelExcelToolChangeCell.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelExcelToolChangeCell.Name = "PalTLPLabelExcelToolChangeCell"
        Me.PalTLPLabelExcelToolChangeCell.Size = New System.Drawing.Size(80, 17)
        Me.PalTLPLabelExcelToolChangeCell.TabIndex = 119
        Me.PalTLPLabelExcelToolChangeCell.Text = "By Changing Cell"
        '
        'PalRangeSelectorExcelToolTargetCell
        '
        Me.PalRangeSelectorExcelToolTargetCell.ButtonToolTip = ""
        Me.PalRangeSelectorExcelToolTargetCell.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalRangeSelectorExcelToolTargetCell.Location = New System.Drawing.Point(89, 65)
        Me.PalRangeSelectorExcelToolTargetCell.MinimumSize = New System.Drawing.Size(100, 20)
        Me.PalRangeSelectorExcelToolTargetCell.Name = "PalRangeSelectorExcelToolTargetCell"
        Me.PalRangeSelectorExcelToolTargetCell.Size = New System.Drawing.Size(311, 20)
        Me.PalRangeSelectorExcelToolTargetCell.TabIndex = 115
        Me.PalRangeSelectorExcelToolTargetCell.TextEditingAllowed = True
        Me.PalRangeSelectorExcelToolTargetCell.TextEditToolTip = ""
        '
        'PalRangeSelectorExcelToolChangeCell
        '
        Me.PalRangeSelectorExcelToolChangeCell.ButtonToolTip = ""
        Me.PalRangeSelectorExcelToolChangeCell.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalRangeSelectorExcelToolChangeCell.Location = New System.Drawing.Point(89, 117)
        Me.PalRangeSelectorExcelToolChangeCell.MinimumSize = New System.Drawing.Size(100, 20)
        Me.PalRangeSelectorExcelToolChangeCell.Name = "PalRangeSelectorExcelToolChangeCell"
        Me.PalRangeSelectorExcelToolChangeCell.Size = New System.Drawing.Size(311, 20)
        Me.PalRangeSelectorExcelToolChangeCell.TabIndex = 120
        Me.PalRangeSelectorExcelToolChangeCell.TextEditingAllowed = True
        Me.PalRangeSelectorExcelToolChangeCell.TextEditToolTip = ""
        '
        'DXTextExcelToolValue
        '
        Me.DXTextExcelToolValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXTextExcelToolValue.Location = New System.Drawing.Point(89, 91)
        Me.DXTextExcelToolValue.Name = "DXTextExcelToolValue"
        Me.DXTextExcelToolValue.Size = New System.Drawing.Size(311, 20)
        Me.DXTextExcelToolValue.TabIndex = 117
        '
        'DXLabelExcelToolDescription
        '
        Me.DXLabelExcelToolDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelExcelToolDescription.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.TLPanelGoalSeekTool.SetColumnSpan(Me.DXLabelExcelToolDescription, 2)
        Me.DXLabelExcelToolDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelExcelToolDescription.LineLocation = DevExpress.XtraEditors.LineLocation.Bottom
        Me.DXLabelExcelToolDescription.Location = New System.Drawing.Point(8, 3)
        Me.DXLabelExcelToolDescription.Margin = New System.Windows.Forms.Padding(8, 3, 8, 3)
        Me.DXLabelExcelToolDescription.Name = "DXLabelExcelToolDescription"
        Me.DXLabelExcelToolDescription.Size = New System.Drawing.Size(387, 49)
        Me.DXLabelExcelToolDescription.TabIndex = 112
        Me.DXLabelExcelToolDescription.Text = "LabelControl1"
        '
        'DXSeparatorExcelTool
        '
        Me.DXSeparatorExcelTool.BackColor = System.Drawing.Color.White
        Me.TLPanelGoalSeekTool.SetColumnSpan(Me.DXSeparatorExcelTool, 2)
        Me.DXSeparatorExcelTool.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXSeparatorExcelTool.Location = New System.Drawing.Point(3, 58)
        Me.DXSeparatorExcelTool.Name = "DXSeparatorExcelTool"
        Me.DXSeparatorExcelTool.Size = New System.Drawing.Size(397, 1)
        Me.DXSeparatorExcelTool.TabIndex = 113
        '
        'DXTabPageConvergence
        '
        Me.DXTabPageConvergence.Appearance.PageClient.BackColor = System.Drawing.SystemColors.Control
        Me.DXTabPageConvergence.Appearance.PageClient.Options.UseBackColor = True
        Me.DXTabPageConvergence.Controls.Add(Me.TLPanelConvergence)
        Me.DXTabPageConvergence.Name = "DXTabPageConvergence"
        Me.DXTabPageConvergence.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageConvergence.Size = New System.Drawing.Size(431, 345)
        Me.DXTabPageConvergence.Text = "Convergence"
        '
        'TLPanelConvergence
        '
        Me.TLPanelConvergence.AutoSize = True
        Me.TLPanelConvergence.ColumnCount = 1
        Me.TLPanelConvergence.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelConvergence.Controls.Add(Me.TLPanelConvergenceOptions, 0, 0)
        Me.TLPanelConvergence.Controls.Add(Me.PalGroupConvergenceTests, 0, 3)
        Me.TLPanelConvergence.Controls.Add(Me.PalGroupConvergenceMonitor, 0, 1)
        Me.TLPanelConvergence.Controls.Add(Me.PalGroupConvergenceDefaultOptions, 0, 2)
        Me.TLPanelConvergence.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelConvergence.Location = New System.Drawing.Point(5, 5)
        Me.TLPanelConvergence.Name = "TLPanelConvergence"
        Me.TLPanelConvergence.RowCount = 4
        Me.TLPanelConvergence.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelConvergence.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelConvergence.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelConvergence.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelConvergence.Size = New System.Drawing.Size(421, 335)
        Me.TLPanelConvergence.TabIndex = 122
        '
        'TLPanelConvergenceOptions
        '
        Me.TLPanelConvergenceOptions.AutoSize = True
        Me.TLPanelConvergenceOptions.ColumnCount = 3
        Me.TLPanelConvergenceOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TLPanelConvergenceOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TLPanelConvergenceOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TLPanelConvergenceOptions.Controls.Add(Me.PalTLPCheckConvergenceTesting, 0, 0)
        Me.TLPanelConvergenceOptions.Controls.Add(Me.PalTLPLabelConvergenceTestingPeriodSuffix, 2, 0)
        Me.TLPanelConvergenceOptions.Controls.Add(Me.DXTextConvergenceTestingPeriod, 1, 0)
        Me.TLPanelConvergenceOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelConvergenceOptions.Location = New System.Drawing.Point(0, 3)
        Me.TLPanelConvergenceOptions.Margin = New System.Windows.Forms.Padding(0, 3, 3, 0)
        Me.TLPanelConvergenceOptions.Name = "TLPanelConvergenceOptions"
        Me.TLPanelConvergenceOptions.RowCount = 1
        Me.TLPanelConvergenceOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelConvergenceOptions.Size = New System.Drawing.Size(418, 26)
        Me.TLPanelConvergenceOptions.TabIndex = 123
        '
        'PalTLPCheckConvergenceTesting
        '
        Me.PalTLPCheckConvergenceTesting.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckConvergenceTesting.Location = New System.Drawing.Point(0, 4)
        Me.PalTLPCheckConvergenceTesting.Margin = New System.Windows.Forms.Padding(0, 4, 3, 3)
        Me.PalTLPCheckConvergenceTesting.Name = "PalTLPCheckConvergenceTesting"
        Me.PalTLPCheckConvergenceTesting.Properties.AutoWidth = True
        Me.PalTLPCheckConvergenceTesting.Properties.Caption = "&Test Convergence Every"
        Me.PalTLPCheckConvergenceTesting.Size = New System.Drawing.Size(142, 20)
        Me.PalTLPCheckConvergenceTesting.TabIndex = 124
        '
        'PalTLPLabelConvergenceTestingPeriodSuffix
        '
        Me.PalTLPLabelConvergenceTestingPeriodSuffix.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelConvergenceTestingPeriodSuffix.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelConvergenceTestingPeriodSuffix.Location = New System.Drawing.Point(207, 6)
        Me.PalTLPLabelConvergenceTestingPeriodSuffix.Margin = New System.Windows.Forms.Padding(6, 6, 3, 3)
        Me.PalTLPLabelConvergenceTestingPeriodSuffix.Name = "PalTLPLabelConvergenceTestingPeriodSuffix"
        Me.PalTLPLabelConvergenceTestingPeriodSuffix.Size = New System.Drawing.Size(47, 13)
        Me.PalTLPLabelConvergenceTestingPeriodSuffix.TabIndex = 127
        Me.PalTLPLabelConvergenceTestingPeriodSuffix.Text = "Iterations"
        '
        'DXTextConvergenceTestingPeriod
        '
        Me.DXTextConvergenceTestingPeriod.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXTextConvergenceTestingPeriod.Location = New System.Drawing.Point(148, 3)
        Me.DXTextConvergenceTestingPeriod.Name = "DXTextConvergenceTestingPeriod"
        Me.DXTextConvergenceTestingPeriod.Size = New System.Drawing.Size(50, 20)
        Me.DXTextConvergenceTestingPeriod.TabIndex = 125
        '
        'PalGroupConvergenceTests
        '
        Me.PalGroupConvergenceTests.AutoSize = True
        Me.PalGroupConvergenceTests.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupConvergenceTests.CaptionImageOptions.Location = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupConvergenceTests.Controls.Add(Me.TLPanelFrameConvergenceTests)
        Me.PalGroupConvergenceTests.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupConvergenceTests.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupConvergenceTests.Location = New System.Drawing.Point(0, 227)
        Me.PalGroupConvergenceTests.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.PalGroupConvergenceTests.Name = "PalGroupConvergenceTests"
        Me.PalGroupConvergenceTests.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupConvergenceTests.Size = New System.Drawing.Size(421, 116)
        Me.PalGroupConvergenceTests.TabIndex = 139
        Me.PalGroupConvergenceTests.Text = "Perform Tests on Simulated"
        '
        'TLPanelFrameConvergenceTests
        '
        Me.TLPanelFrameConvergenceTests.AutoSize = True
        Me.TLPanelFrameConvergenceTests.ColumnCount = 3
        Me.TLPanelFrameConvergenceTests.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 44.44444!))
        Me.TLPanelFrameConvergenceTests.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 22.22222!))
        Me.TLPanelFrameConvergenceTests.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TLPanelFrameConvergenceTests.Controls.Add(Me.PalTLPCheckConvergenceTestMean, 0, 0)
        Me.TLPanelFrameConvergenceTests.Controls.Add(Me.PalTLPCheckConvergenceTestStdDeviation, 0, 1)
        Me.TLPanelFrameConvergenceTests.Controls.Add(Me.PalTLPCheckConvergenceTestPercentile, 0, 2)
        Me.TLPanelFrameConvergenceTests.Controls.Add(Me.DXComboConvergencePercentile, 1, 2)
        Me.TLPanelFrameConvergenceTests.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelFrameConvergenceTests.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelFrameConvergenceTests.Name = "TLPanelFrameConvergenceTests"
        Me.TLPanelFrameConvergenceTests.RowCount = 3
        Me.TLPanelFrameConvergenceTests.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelFrameConvergenceTests.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelFrameConvergenceTests.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelFrameConvergenceTests.Size = New System.Drawing.Size(403, 81)
        Me.TLPanelFrameConvergenceTests.TabIndex = 140
        '
        'PalTLPCheckConvergenceTestMean
        '
        Me.TLPanelFrameConvergenceTests.SetColumnSpan(Me.PalTLPCheckConvergenceTestMean, 2)
        Me.PalTLPCheckConvergenceTestMean.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckConvergenceTestMean.Location = New System.Drawing.Point(3, 4)
        Me.PalTLPCheckConvergenceTestMean.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckConvergenceTestMean.Name = "PalTLPCheckConvergenceTestMean"
        Me.PalTLPCheckConvergenceTestMean.Properties.Caption = "Mea&n"
        Me.PalTLPCheckConvergenceTestMean.Size = New System.Drawing.Size(262, 20)
        Me.PalTLPCheckConvergenceTestMean.TabIndex = 141
        '
        'PalTLPCheckConvergenceTestStdDeviation
        '
        Me.TLPanelFrameConvergenceTests.SetColumnSpan(Me.PalTLPCheckConvergenceTestStdDeviation, 2)
        Me.PalTLPCheckConvergenceTestStdDeviation.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckConvergenceTestStdDeviation.Location = New System.Drawing.Point(3, 31)
        Me.PalTLPCheckConvergenceTestStdDeviation.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckConvergenceTestStdDeviation.Name = "PalTLPCheckConvergenceTestStdDeviation"
        Me.PalTLPCheckConvergenceTestStdDeviation.Properties.Caption = "Stan&dard Deviation"
        Me.PalTLPCheckConvergenceTestStdDeviation.Size = New System.Drawing.Size(262, 20)
        Me.PalTLPCheckConvergenceTestStdDeviation.TabIndex = 142
        '
        'PalTLPCheckConvergenceTestPercentile
        '
        Me.PalTLPCheckConvergenceTestPercentile.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckConvergenceTestPercentile.Location = New System.Drawing.Point(3, 58)
        Me.PalTLPCheckConvergenceTestPercentile.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckConvergenceTestPercentile.Name = "PalTLPCheckConvergenceTestPercentile"
        Me.PalTLPCheckConvergenceTestPercentile.Properties.Caption = "&Percentile"
        Me.PalTLPCheckConvergenceTestPercentile.Size = New System.Drawing.Size(173, 20)
        Me.PalTLPCheckConvergenceTestPercentile.TabIndex = 143
        '
        'DXComboConvergencePercentile
        '
        Me.DXComboConvergencePercentile.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXComboConvergencePercentile.Location = New System.Drawing.Point(182, 57)
        Me.DXComboConvergencePercentile.Name = "DXComboConvergencePercentile"
        Me.DXComboConvergencePercentile.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboConvergencePercentile.Size = New System.Drawing.Size(83, 20)
        Me.DXComboConvergencePercentile.TabIndex = 144
        '
        'PalGroupConvergenceMonitor
        '
        Me.PalGroupConvergenceMonitor.AutoSize = True
        Me.PalGroupConvergenceMonitor.CaptionImageOptions.Location = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupConvergenceMonitor.Controls.Add(Me.TLPanelConvergenceMonitor)
        Me.PalGroupConvergenceMonitor.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupConvergenceMonitor.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupConvergenceMonitor.Location = New System.Drawing.Point(0, 37)
        Me.PalGroupConvergenceMonitor.Margin = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.PalGroupConvergenceMonitor.Name = "PalGroupConvergenceMonitor"
        Me.PalGroupConvergenceMonitor.Padding = New System.Windows.Forms.Padding(7, 0, 0, 0)
        Me.PalGroupConvergenceMonitor.Size = New System.Drawing.Size(421, 83)
        Me.PalGroupConvergenceMonitor.TabIndex = 128
        Me.PalGroupConvergenceMonitor.Text = "Monitor"
        '
        'TLPanelConvergenceMonitor
        '
        Me.TLPanelConvergenceMonitor.AutoSize = True
        Me.TLPanelConvergenceMonitor.ColumnCount = 1
        Me.TLPanelConvergenceMonitor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelConvergenceMonitor.Controls.Add(Me.PalRadioGroupMonitor, 0, 0)
        Me.TLPanelConvergenceMonitor.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelConvergenceMonitor.Location = New System.Drawing.Point(9, 23)
        Me.TLPanelConvergenceMonitor.Name = "TLPanelConvergenceMonitor"
        Me.TLPanelConvergenceMonitor.RowCount = 1
        Me.TLPanelConvergenceMonitor.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelConvergenceMonitor.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 58.0!))
        Me.TLPanelConvergenceMonitor.Size = New System.Drawing.Size(410, 58)
        Me.TLPanelConvergenceMonitor.TabIndex = 129
        '
        'PalRadioGroupMonitor
        '
        Me.PalRadioGroupMonitor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalRadioGroupMonitor.Location = New System.Drawing.Point(0, 0)
        Me.PalRadioGroupMonitor.Margin = New System.Windows.Forms.Padding(0)
        Me.PalRadioGroupMonitor.Name = "PalRadioGroupMonitor"
        Me.PalRadioGroupMonitor.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.PalRadioGroupMonitor.Properties.Appearance.Options.UseBackColor = True
        Me.PalRadioGroupMonitor.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PalRadioGroupMonitor.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("OptionConvergenceMonitorAll", "&All Outputs"), New DevExpress.XtraEditors.Controls.RadioGroupItem("OptionConvergenceMonitorMarked", "&Only Outputs with RiskConvergence Function")})
        Me.PalRadioGroupMonitor.Size = New System.Drawing.Size(410, 58)
        Me.PalRadioGroupMonitor.TabIndex = 130
        '
        'PalGroupConvergenceDefaultOptions
        '
        Me.PalGroupConvergenceDefaultOptions.AutoSize = True
        Me.PalGroupConvergenceDefaultOptions.CaptionImageOptions.Location = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupConvergenceDefaultOptions.Controls.Add(Me.TLPanelConvergenceDefaultOptions)
        Me.PalGroupConvergenceDefaultOptions.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupConvergenceDefaultOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupConvergenceDefaultOptions.Location = New System.Drawing.Point(0, 130)
        Me.PalGroupConvergenceDefaultOptions.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.PalGroupConvergenceDefaultOptions.Name = "PalGroupConvergenceDefaultOptions"
        Me.PalGroupConvergenceDefaultOptions.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupConvergenceDefaultOptions.Size = New System.Drawing.Size(421, 87)
        Me.PalGroupConvergenceDefaultOptions.TabIndex = 131
        Me.PalGroupConvergenceDefaultOptions.Text = "Default Convergence Options"
        '
        'TLPanelConvergenceDefaultOptions
        '
        Me.TLPanelConvergenceDefaultOptions.AutoSize = True
        Me.TLPanelConvergenceDefaultOptions.ColumnCount = 3
        Me.TLPanelConvergenceDefaultOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 44.44444!))
        Me.TLPanelConvergenceDefaultOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 22.22222!))
        Me.TLPanelConvergenceDefaultOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TLPanelConvergenceDefaultOptions.Controls.Add(Me.PalTLPLabelConvergenceTolerance, 0, 0)
        Me.TLPanelConvergenceDefaultOptions.Controls.Add(Me.PalTLPLabelConvergenceConfidenceLevel, 0, 1)
        Me.TLPanelConvergenceDefaultOptions.Controls.Add(Me.DXComboConvergenceTolerance, 1, 0)
        Me.TLPanelConvergenceDefaultOptions.Controls.Add(Me.DXComboConvergenceConfidenceLevel, 1, 1)
        Me.TLPanelConvergenceDefaultOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelConvergenceDefaultOptions.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelConvergenceDefaultOptions.Name = "TLPanelConvergenceDefaultOptions"
        Me.TLPanelConvergenceDefaultOptions.RowCount = 2
        Me.TLPanelConvergenceDefaultOptions.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelConvergenceDefaultOptions.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelConvergenceDefaultOptions.Size = New System.Drawing.Size(403, 52)
        Me.TLPanelConvergenceDefaultOptions.TabIndex = 132
        '
        'PalTLPLabelConvergenceTolerance
        '
        Me.PalTLPLabelConvergenceTolerance.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelConvergenceTolerance.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelConvergenceTolerance.Location = New System.Drawing.Point(3, 7)
        Me.PalTLPLabelConvergenceTolerance.Margin = New System.Windows.Forms.Padding(3, 7, 3, 3)
        Me.PalTLPLabelConvergenceTolerance.Name = "PalTLPLabelConvergenceTolerance"
        Me.PalTLPLabelConvergenceTolerance.Size = New System.Drawing.Size(114, 13)
        Me.PalTLPLabelConvergenceTolerance.TabIndex = 133
        Me.PalTLPLabelConvergenceTolerance.Text = "Convergence &Tolerance"
        '
        'PalTLPLabelConvergenceConfidenceLevel
        '
        Me.PalTLPLabelConvergenceConfidenceLevel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelConvergenceConfidenceLevel.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelConvergenceConfidenceLevel.Location = New System.Drawing.Point(3, 33)
        Me.PalTLPLabelConvergenceConfidenceLevel.Margin = New System.Windows.Forms.Padding(3, 7, 3, 3)
        Me.PalTLPLabelConvergenceConfidenceLevel.Name = "PalTLPLabelConvergenceConfidenceLevel"
        Me.PalTLPLabelConvergenceConfidenceLevel.Size = New System.Drawing.Size(82, 13)
        Me.PalTLPLabelConvergenceConfidenceLevel.TabIndex = 136
        Me.PalTLPLabelConvergenceConfidenceLevel.Text = "Confidence &Level"
        '
        'DXComboConvergenceTolerance
        '
        Me.DXComboConvergenceTolerance.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXComboConvergenceTolerance.Location = New System.Drawing.Point(182, 3)
        Me.DXComboConvergenceTolerance.Name = "DXComboConvergenceTolerance"
        Me.DXComboConvergenceTolerance.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboConvergenceTolerance.Size = New System.Drawing.Size(83, 20)
        Me.DXComboConvergenceTolerance.TabIndex = 134
        '
        'DXComboConvergenceConfidenceLevel
        '
        Me.DXComboConvergenceConfidenceLevel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXComboConvergenceConfidenceLevel.Location = New System.Drawing.Point(182, 29)
        Me.DXComboConvergenceConfidenceLevel.Name = "DXComboConvergenceConfidenceLevel"
        Me.DXComboConvergenceConfidenceLevel.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboConvergenceConfidenceLevel.Size = New System.Drawing.Size(83, 20)
        Me.DXComboConvergenceConfidenceLevel.TabIndex = 137
        '
        'DXPanelSeparator3
        '
        Me.DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator3.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator3.Location = New System.Drawing.Point(24, 0)
        Me.DXPanelSeparator3.Name = "DXPanelSeparator3"
        Me.DXPanelSeparator3.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator3.TabIndex = 148
        '
        'DXDropDownButtonDefaults
        '
        Me.DXDropDownButtonDefaults.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropDownButtonDefaults.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Hide
        Me.DXDropDownButtonDefaults.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.DXDropDownButtonDefaults.Location = New System.Drawing.Point(28, 0)
        Me.DXDropDownButtonDefaults.Name = "DXDropDownButtonDefaults"
        Me.DXDropDownButtonDefaults.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonDefaults.TabIndex = 149
        '
        'SimulationSettingsDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(443, 409)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MaximumSize = New System.Drawing.Size(788, 560)
        Me.Name = "SimulationSettingsDialog"
        Me.Text = "Simulation Settings"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXTabCtrlMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabCtrlMain.ResumeLayout(False)
        Me.DXTabPageGeneral.ResumeLayout(False)
        Me.DXTabPageGeneral.PerformLayout()
        Me.TLPanelGeneral.ResumeLayout(False)
        Me.TLPanelGeneral.PerformLayout()
        CType(Me.PalGroupStandardRecalc, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupStandardRecalc.ResumeLayout(False)
        Me.PalGroupStandardRecalc.PerformLayout()
        Me.TLPanelStandardRecalc.ResumeLayout(False)
        Me.TLPanelStandardRecalc.PerformLayout()
        CType(Me.DXCheckButtonStaticValues.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckButtonRandomValues.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXComboStaticValueDefaultPercentile.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXComboStaticValueDefault.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXTextActiveSimulationNumber.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupSimulationRuntime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupSimulationRuntime.ResumeLayout(False)
        Me.PalGroupSimulationRuntime.PerformLayout()
        Me.TLPanelSimulationRuntime.ResumeLayout(False)
        Me.TLPanelSimulationRuntime.PerformLayout()
        CType(Me.DXComboNoSimulations.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXComboNoIterations.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXComboMultipleCPUSupport.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalComboNoCPUs.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextAutoMaximum.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabPageView.ResumeLayout(False)
        Me.DXTabPageView.PerformLayout()
        Me.TLPanelView.ResumeLayout(False)
        Me.TLPanelView.PerformLayout()
        CType(Me.PalGroupDefaultResultsDisplay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupDefaultResultsDisplay.ResumeLayout(False)
        CType(Me.PalRadioGroupAutomaticResults.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupViewOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupViewOptions.ResumeLayout(False)
        Me.PalGroupViewOptions.PerformLayout()
        Me.TLPanelViewOptions.ResumeLayout(False)
        CType(Me.PalTLPCheckMinimizeExcel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckShowSimulationProgressWindow.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckLiveUpdate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckShowExcelRecalculations.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckPauseOnOutputErrors.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabPageSampling.ResumeLayout(False)
        Me.DXTabPageSampling.PerformLayout()
        Me.TLPanelSampling.ResumeLayout(False)
        Me.TLPanelSampling.PerformLayout()
        CType(Me.PalGroupRandomNumbers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupRandomNumbers.ResumeLayout(False)
        Me.PalGroupRandomNumbers.PerformLayout()
        Me.TLPanelRandomNumbers.ResumeLayout(False)
        Me.TLPanelRandomNumbers.PerformLayout()
        CType(Me.DXComboSamplingType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXComboRandomNumberGenerator.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXComboInitialSeed.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXComboMultipleSimulationsSeed.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXTextInitialSeed.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupOtherSamplingOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupOtherSamplingOptions.ResumeLayout(False)
        Me.PalGroupOtherSamplingOptions.PerformLayout()
        Me.TLPanelOtherSamplingOptions.ResumeLayout(False)
        Me.TLPanelOtherSamplingOptions.PerformLayout()
        CType(Me.DXComboCorrelations.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXComboCollectDistributionSamples.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXComboSmartSensitivityAnalysis.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXComboUpdateStatisticFunctions.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabPageMacros.ResumeLayout(False)
        Me.DXTabPageMacros.PerformLayout()
        Me.TLPanelMacros.ResumeLayout(False)
        CType(Me.PalGroupRunDuringSimulation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupRunDuringSimulation.ResumeLayout(False)
        Me.PalGroupRunDuringSimulation.PerformLayout()
        Me.TLPanelMacroMode.ResumeLayout(False)
        CType(Me.DXComboExcelTool.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckEditVBAMacros.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckEditExcelTool.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMacros, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMacros.ResumeLayout(False)
        Me.DXPanelMacros.PerformLayout()
        CType(Me.DXPanelVBAMacros, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelVBAMacros.ResumeLayout(False)
        Me.DXPanelVBAMacros.PerformLayout()
        Me.TLPanelVBAMacros.ResumeLayout(False)
        Me.TLPanelVBAMacros.PerformLayout()
        CType(Me.PalGroupMacroAdditionalCalculations, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupMacroAdditionalCalculations.ResumeLayout(False)
        Me.PalGroupMacroAdditionalCalculations.PerformLayout()
        Me.TLPanelMacroAdditionalCalculations.ResumeLayout(False)
        CType(Me.PalRadioGroupMacroAdditionalCalculations.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupMacros, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupMacros.ResumeLayout(False)
        Me.PalGroupMacros.PerformLayout()
        Me.TLPanelRunMacro.ResumeLayout(False)
        CType(Me.PalTLPCheckMacroBeforeSimulation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckMacroBeforeRecalc.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckMacroAfterRecalc.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckMacroAfterSimulation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXTextMacroBeforeSimulation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXTextMacroBeforeRecalc.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXTextMacroAfterRecalc.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXTextMacroAfterSimulation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelExcelTool, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelExcelTool.ResumeLayout(False)
        Me.DXPanelExcelTool.PerformLayout()
        Me.TLPanelExcelTool.ResumeLayout(False)
        Me.TLPanelExcelTool.PerformLayout()
        CType(Me.PalGroupExcelTool, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupExcelTool.ResumeLayout(False)
        Me.PalGroupExcelTool.PerformLayout()
        Me.TLPanelGoalSeekTool.ResumeLayout(False)
        Me.TLPanelGoalSeekTool.PerformLayout()
        CType(Me.DXTextExcelToolValue.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXSeparatorExcelTool, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabPageConvergence.ResumeLayout(False)
        Me.DXTabPageConvergence.PerformLayout()
        Me.TLPanelConvergence.ResumeLayout(False)
        Me.TLPanelConvergence.PerformLayout()
        Me.TLPanelConvergenceOptions.ResumeLayout(False)
        Me.TLPanelConvergenceOptions.PerformLayout()
        CType(Me.PalTLPCheckConvergenceTesting.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXTextConvergenceTestingPeriod.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupConvergenceTests, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupConvergenceTests.ResumeLayout(False)
        Me.PalGroupConvergenceTests.PerformLayout()
        Me.TLPanelFrameConvergenceTests.ResumeLayout(False)
        CType(Me.PalTLPCheckConvergenceTestMean.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckConvergenceTestStdDeviation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckConvergenceTestPercentile.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXComboConvergencePercentile.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupConvergenceMonitor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupConvergenceMonitor.ResumeLayout(False)
        Me.PalGroupConvergenceMonitor.PerformLayout()
        Me.TLPanelConvergenceMonitor.ResumeLayout(False)
        CType(Me.PalRadioGroupMonitor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupConvergenceDefaultOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupConvergenceDefaultOptions.ResumeLayout(False)
        Me.PalGroupConvergenceDefaultOptions.PerformLayout()
        Me.TLPanelConvergenceDefaultOptions.ResumeLayout(False)
        Me.TLPanelConvergenceDefaultOptions.PerformLayout()
        CType(Me.DXComboConvergenceTolerance.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXComboConvergenceConfidenceLevel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
