Partial Class OptimizationSettingsDialog
    Inherits DT.CoreUI.GalvatorDialog

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OptimizationSettingsDialog))
        Me.XtraTabControlOptimizationSettings = New DevExpress.XtraTab.XtraTabControl()
        Me.DXTabPageRuntime = New DevExpress.XtraTab.XtraTabPage()
        Me.TableLayoutPanelRuntime = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupControlStandardOptimization = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanelStandardOptimizationRuntime = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPCheckTrials = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckTime = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckProgress = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPLabelProgressMaximumChange = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelProgressNumberTrials = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPCheckFormulaStoppingCondition = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTextEditTrialsCount = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextEditTimeSpan = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextEditProgressTrialsCount = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTLPCheckStopOnError = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.DXButtonFormulaEx = New DevExpress.XtraEditors.SimpleButton()
        Me.PalEnumComboTimeUnit = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.PalTextEditFormula = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextEditProgressMaximumChange = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalEnumComboProgressMaxChange = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.PalGroupControlEFOptimization = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanelEFOptimizationRuntime = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPCheckEFTrialsPerConstraininfValue = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckEditEFTime = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckEditEFProgress = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPLabelEFProgressMaximumChange = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelEFProgressNumberTrials = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTextEditEFTrialsCount = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextEditEFTimeSpan = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextEditEFProgressTrialsCount = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalEnumComboEFTimeSpanUnit = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.PalTextEditEFProgressMaximumChange = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalEnumComboEFProgressMaxChange = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.DXTabPageAdvanced = New DevExpress.XtraTab.XtraTabPage()
        Me.TableLayoutPanelAdvancedOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupControlDuringOptimization = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanelMultipleCPUsOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPCheckEditShowExcelRecalculation = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckEditMinimizeExcel = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalEnumComboEditRecalculations = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.PalGroupControlEngineSettings = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanelOptimizationEngineOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.PalComboEditGAMutationRate = New Galvator.DT.CoreUI.PalComboEdit()
        Me.PalTLPLabelGAMutationRate = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTextEditGACrossoverRate = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTLPLabelGACrossoverRate = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelGAPopulationSize = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTextEditGAPopulationSize = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTLPLabelOptimizationEngine = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalEnumComboOptimizationEngine = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.PalGroupControlRunExcelMacro = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanelRunExcelMacro = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTextEditBeforeRecalculationTrialMacroName = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTLPCheckEditAfterRecalculationTrial = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckEditBeforeRecalculationTrial = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckEditAtStartOptimization = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTextEditAtStartOptimizationMacroName = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextEditAfterStoringOutputMacroName = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextEditEndOptimizationMacroName = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTLPCheckEditAfterStoringOutput = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckEditAtEndOptimization = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTextEditAfterRecalculationTrialMacroName = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.DXDropDownButtonDefaults = New DevExpress.XtraEditors.DropDownButton()
        Me.DXPanelSeparator3 = New DevExpress.XtraEditors.PanelControl()
        Me.PalTLPLabelRandomInitialSeed = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalComboEditRandomInitialSeed = New Galvator.DT.CoreUI.PalComboEdit()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.XtraTabControlOptimizationSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControlOptimizationSettings.SuspendLayout()
        Me.DXTabPageRuntime.SuspendLayout()
        Me.TableLayoutPanelRuntime.SuspendLayout()
        CType(Me.PalGroupControlStandardOptimization, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupControlStandardOptimization.SuspendLayout()
        Me.TableLayoutPanelStandardOptimizationRuntime.SuspendLayout()
        CType(Me.PalTLPCheckTrials.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckTime.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckProgress.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckFormulaStoppingCondition.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEditTrialsCount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEditTimeSpan.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEditProgressTrialsCount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckStopOnError.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalEnumComboTimeUnit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEditFormula.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEditProgressMaximumChange.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalEnumComboProgressMaxChange.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupControlEFOptimization, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupControlEFOptimization.SuspendLayout()
        Me.TableLayoutPanelEFOptimizationRuntime.SuspendLayout()
        CType(Me.PalTLPCheckEFTrialsPerConstraininfValue.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckEditEFTime.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckEditEFProgress.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEditEFTrialsCount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEditEFTimeSpan.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEditEFProgressTrialsCount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalEnumComboEFTimeSpanUnit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEditEFProgressMaximumChange.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalEnumComboEFProgressMaxChange.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabPageAdvanced.SuspendLayout()
        Me.TableLayoutPanelAdvancedOptions.SuspendLayout()
        CType(Me.PalGroupControlDuringOptimization, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupControlDuringOptimization.SuspendLayout()
        Me.TableLayoutPanelMultipleCPUsOptions.SuspendLayout()
        CType(Me.PalTLPCheckEditShowExcelRecalculation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckEditMinimizeExcel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalEnumComboEditRecalculations.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupControlEngineSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupControlEngineSettings.SuspendLayout()
        Me.TableLayoutPanelOptimizationEngineOptions.SuspendLayout()
        CType(Me.PalComboEditGAMutationRate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEditGACrossoverRate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEditGAPopulationSize.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalEnumComboOptimizationEngine.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupControlRunExcelMacro, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupControlRunExcelMacro.SuspendLayout()
        Me.TableLayoutPanelRunExcelMacro.SuspendLayout()
        CType(Me.PalTextEditBeforeRecalculationTrialMacroName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckEditAfterRecalculationTrial.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckEditBeforeRecalculationTrial.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckEditAtStartOptimization.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEditAtStartOptimizationMacroName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEditAfterStoringOutputMacroName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEditEndOptimizationMacroName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckEditAfterStoringOutput.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckEditAtEndOptimization.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEditAfterRecalculationTrialMacroName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalComboEditRandomInitialSeed.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonDefaults)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator3)
        Me.DXPanelBottom.Controls.Add(Me.PanelControl1)
        Me.DXPanelBottom.Location = New System.Drawing.Point(3, 535)
        Me.DXPanelBottom.Size = New System.Drawing.Size(518, 24)
        Me.DXPanelBottom.TabIndex = 88
        Me.DXPanelBottom.Controls.SetChildIndex(Me.PanelControl1, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator3, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonDefaults, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.XtraTabControlOptimizationSettings)
        Me.DXPanelMain.Size = New System.Drawing.Size(518, 525)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(528, 562)
        '
        'XtraTabControlOptimizationSettings
        '
        Me.XtraTabControlOptimizationSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabControlOptimizationSettings.Location = New System.Drawing.Point(0, 0)
        Me.XtraTabControlOptimizationSettings.Name = "XtraTabControlOptimizationSettings"
        Me.XtraTabControlOptimizationSettings.SelectedTabPage = Me.DXTabPageRuntime
        Me.XtraTabControlOptimizationSettings.Size = New System.Drawing.Size(518, 525)
        Me.XtraTabControlOptimizationSettings.TabIndex = 3
        Me.XtraTabControlOptimizationSettings.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.DXTabPageRuntime, Me.DXTabPageAdvanced})
        '
        'DXTabPageRuntime
        '
        Me.DXTabPageRuntime.Controls.Add(Me.TableLayoutPanelRuntime)
        Me.DXTabPageRuntime.Name = "DXTabPageRuntime"
        Me.DXTabPageRuntime.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageRuntime.Size = New System.Drawing.Size(516, 500)
        Me.DXTabPageRuntime.Text = "Runtime"
        '
        'TableLayoutPanelRuntime
        '
        Me.TableLayoutPanelRuntime.ColumnCount = 1
        Me.TableLayoutPanelRuntime.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelRuntime.Controls.Add(Me.PalGroupControlStandardOptimization, 0, 0)
        Me.TableLayoutPanelRuntime.Controls.Add(Me.PalGroupControlEFOptimization, 0, 1)
        Me.TableLayoutPanelRuntime.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelRuntime.Location = New System.Drawing.Point(5, 5)
        Me.TableLayoutPanelRuntime.Name = "TableLayoutPanelRuntime"
        Me.TableLayoutPanelRuntime.RowCount = 2
        Me.TableLayoutPanelRuntime.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 57.0!))
        Me.TableLayoutPanelRuntime.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 43.0!))
        Me.TableLayoutPanelRuntime.Size = New System.Drawing.Size(506, 490)
        Me.TableLayoutPanelRuntime.TabIndex = 5
        '
        'PalGroupControlStandardOptimization
        '
        Me.PalGroupControlStandardOptimization.Controls.Add(Me.TableLayoutPanelStandardOptimizationRuntime)
        Me.PalGroupControlStandardOptimization.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupControlStandardOptimization.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupControlStandardOptimization.Location = New System.Drawing.Point(0, 0)
        Me.PalGroupControlStandardOptimization.Margin = New System.Windows.Forms.Padding(0, 0, 0, 8)
        Me.PalGroupControlStandardOptimization.Name = "PalGroupControlStandardOptimization"
        Me.PalGroupControlStandardOptimization.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupControlStandardOptimization.Size = New System.Drawing.Size(506, 271)
        Me.PalGroupControlStandardOptimization.TabIndex = 6
        Me.PalGroupControlStandardOptimization.Text = "Standard Optimization"
        '
        'TableLayoutPanelStandardOptimizationRuntime
        '
        Me.TableLayoutPanelStandardOptimizationRuntime.ColumnCount = 5
        Me.TableLayoutPanelStandardOptimizationRuntime.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 45.0!))
        Me.TableLayoutPanelStandardOptimizationRuntime.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.TableLayoutPanelStandardOptimizationRuntime.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.TableLayoutPanelStandardOptimizationRuntime.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanelStandardOptimizationRuntime.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 41.0!))
        Me.TableLayoutPanelStandardOptimizationRuntime.Controls.Add(Me.PalTLPCheckTrials, 0, 0)
        Me.TableLayoutPanelStandardOptimizationRuntime.Controls.Add(Me.PalTLPCheckTime, 0, 1)
        Me.TableLayoutPanelStandardOptimizationRuntime.Controls.Add(Me.PalTLPCheckProgress, 0, 2)
        Me.TableLayoutPanelStandardOptimizationRuntime.Controls.Add(Me.PalTLPLabelProgressMaximumChange, 0, 3)
        Me.TableLayoutPanelStandardOptimizationRuntime.Controls.Add(Me.PalTLPLabelProgressNumberTrials, 0, 4)
        Me.TableLayoutPanelStandardOptimizationRuntime.Controls.Add(Me.PalTLPCheckFormulaStoppingCondition, 0, 5)
        Me.TableLayoutPanelStandardOptimizationRuntime.Controls.Add(Me.PalTextEditTrialsCount, 1, 0)
        Me.TableLayoutPanelStandardOptimizationRuntime.Controls.Add(Me.PalTextEditTimeSpan, 1, 1)
        Me.TableLayoutPanelStandardOptimizationRuntime.Controls.Add(Me.PalTextEditProgressTrialsCount, 1, 4)
        Me.TableLayoutPanelStandardOptimizationRuntime.Controls.Add(Me.PalTLPCheckStopOnError, 0, 6)
        Me.TableLayoutPanelStandardOptimizationRuntime.Controls.Add(Me.DXButtonFormulaEx, 4, 5)
        Me.TableLayoutPanelStandardOptimizationRuntime.Controls.Add(Me.PalEnumComboTimeUnit, 2, 1)
        Me.TableLayoutPanelStandardOptimizationRuntime.Controls.Add(Me.PalTextEditFormula, 1, 5)
        Me.TableLayoutPanelStandardOptimizationRuntime.Controls.Add(Me.PalTextEditProgressMaximumChange, 2, 3)
        Me.TableLayoutPanelStandardOptimizationRuntime.Controls.Add(Me.PalEnumComboProgressMaxChange, 1, 3)
        Me.TableLayoutPanelStandardOptimizationRuntime.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanelStandardOptimizationRuntime.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanelStandardOptimizationRuntime.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.TableLayoutPanelStandardOptimizationRuntime.Name = "TableLayoutPanelStandardOptimizationRuntime"
        Me.TableLayoutPanelStandardOptimizationRuntime.RowCount = 7
        Me.TableLayoutPanelStandardOptimizationRuntime.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelStandardOptimizationRuntime.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelStandardOptimizationRuntime.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelStandardOptimizationRuntime.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelStandardOptimizationRuntime.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelStandardOptimizationRuntime.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelStandardOptimizationRuntime.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelStandardOptimizationRuntime.Size = New System.Drawing.Size(488, 189)
        Me.TableLayoutPanelStandardOptimizationRuntime.TabIndex = 7
        '
        'PalTLPCheckTrials
        '
        Me.PalTLPCheckTrials.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckTrials.Location = New System.Drawing.Point(3, 4)
        Me.PalTLPCheckTrials.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckTrials.Name = "PalTLPCheckTrials"
        Me.PalTLPCheckTrials.Properties.Caption = "Trials"
        Me.PalTLPCheckTrials.Size = New System.Drawing.Size(195, 20)
        Me.PalTLPCheckTrials.TabIndex = 8
        '
        'PalTLPCheckTime
        '
        Me.PalTLPCheckTime.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckTime.Location = New System.Drawing.Point(3, 31)
        Me.PalTLPCheckTime.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckTime.Name = "PalTLPCheckTime"
        Me.PalTLPCheckTime.Properties.Caption = "Time"
        Me.PalTLPCheckTime.Size = New System.Drawing.Size(195, 20)
        Me.PalTLPCheckTime.TabIndex = 11
        '
        'PalTLPCheckProgress
        '
        Me.PalTLPCheckProgress.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckProgress.Location = New System.Drawing.Point(3, 58)
        Me.PalTLPCheckProgress.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckProgress.Name = "PalTLPCheckProgress"
        Me.PalTLPCheckProgress.Properties.Caption = "Progress"
        Me.PalTLPCheckProgress.Size = New System.Drawing.Size(195, 20)
        Me.PalTLPCheckProgress.TabIndex = 16
        '
        'PalTLPLabelProgressMaximumChange
        '
        Me.PalTLPLabelProgressMaximumChange.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelProgressMaximumChange.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelProgressMaximumChange.Location = New System.Drawing.Point(22, 87)
        Me.PalTLPLabelProgressMaximumChange.Margin = New System.Windows.Forms.Padding(22, 6, 3, 3)
        Me.PalTLPLabelProgressMaximumChange.Name = "PalTLPLabelProgressMaximumChange"
        Me.PalTLPLabelProgressMaximumChange.Size = New System.Drawing.Size(84, 13)
        Me.PalTLPLabelProgressMaximumChange.TabIndex = 17
        Me.PalTLPLabelProgressMaximumChange.Text = "Maximum Change"
        '
        'PalTLPLabelProgressNumberTrials
        '
        Me.PalTLPLabelProgressNumberTrials.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelProgressNumberTrials.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelProgressNumberTrials.Location = New System.Drawing.Point(22, 113)
        Me.PalTLPLabelProgressNumberTrials.Margin = New System.Windows.Forms.Padding(22, 6, 3, 3)
        Me.PalTLPLabelProgressNumberTrials.Name = "PalTLPLabelProgressNumberTrials"
        Me.PalTLPLabelProgressNumberTrials.Size = New System.Drawing.Size(78, 13)
        Me.PalTLPLabelProgressNumberTrials.TabIndex = 22
        Me.PalTLPLabelProgressNumberTrials.Text = "Number of Trials"
        '
        'PalTLPCheckFormulaStoppingCondition
        '
        Me.PalTLPCheckFormulaStoppingCondition.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckFormulaStoppingCondition.Location = New System.Drawing.Point(3, 137)
        Me.PalTLPCheckFormulaStoppingCondition.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckFormulaStoppingCondition.Name = "PalTLPCheckFormulaStoppingCondition"
        Me.PalTLPCheckFormulaStoppingCondition.Properties.Caption = "Formula is True"
        Me.PalTLPCheckFormulaStoppingCondition.Size = New System.Drawing.Size(195, 20)
        Me.PalTLPCheckFormulaStoppingCondition.TabIndex = 25
        '
        'PalTextEditTrialsCount
        '
        Me.PalTextEditTrialsCount.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextEditTrialsCount.Location = New System.Drawing.Point(204, 3)
        Me.PalTextEditTrialsCount.Name = "PalTextEditTrialsCount"
        Me.PalTextEditTrialsCount.Size = New System.Drawing.Size(128, 20)
        Me.PalTextEditTrialsCount.TabIndex = 9
        '
        'PalTextEditTimeSpan
        '
        Me.PalTextEditTimeSpan.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextEditTimeSpan.Location = New System.Drawing.Point(204, 30)
        Me.PalTextEditTimeSpan.Name = "PalTextEditTimeSpan"
        Me.PalTextEditTimeSpan.Size = New System.Drawing.Size(128, 20)
        Me.PalTextEditTimeSpan.TabIndex = 12
        '
        'PalTextEditProgressTrialsCount
        '
        Me.PalTextEditProgressTrialsCount.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextEditProgressTrialsCount.Location = New System.Drawing.Point(204, 110)
        Me.PalTextEditProgressTrialsCount.Name = "PalTextEditProgressTrialsCount"
        Me.PalTextEditProgressTrialsCount.Size = New System.Drawing.Size(128, 20)
        Me.PalTextEditProgressTrialsCount.TabIndex = 23
        '
        'PalTLPCheckStopOnError
        '
        Me.PalTLPCheckStopOnError.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckStopOnError.Location = New System.Drawing.Point(3, 167)
        Me.PalTLPCheckStopOnError.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckStopOnError.Name = "PalTLPCheckStopOnError"
        Me.PalTLPCheckStopOnError.Properties.Caption = "Stop on Error"
        Me.PalTLPCheckStopOnError.Size = New System.Drawing.Size(195, 20)
        Me.PalTLPCheckStopOnError.TabIndex = 29
        '
        'DXButtonFormulaEx
        '
        Me.DXButtonFormulaEx.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXButtonFormulaEx.ImageOptions.Image = CType(resources.GetObject("DXButtonFormulaEx.ImageOptions.Image"), System.Drawing.Image)
        Me.DXButtonFormulaEx.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DXButtonFormulaEx.Location = New System.Drawing.Point(449, 136)
        Me.DXButtonFormulaEx.Name = "DXButtonFormulaEx"
        Me.DXButtonFormulaEx.Size = New System.Drawing.Size(22, 24)
        Me.DXButtonFormulaEx.TabIndex = 28
        '
        'PalEnumComboTimeUnit
        '
        Me.TableLayoutPanelStandardOptimizationRuntime.SetColumnSpan(Me.PalEnumComboTimeUnit, 3)
        Me.PalEnumComboTimeUnit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalEnumComboTimeUnit.Location = New System.Drawing.Point(338, 30)
        Me.PalEnumComboTimeUnit.Name = "PalEnumComboTimeUnit"
        Me.PalEnumComboTimeUnit.Properties.AutoComplete = False
        Me.PalEnumComboTimeUnit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboTimeUnit.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalEnumComboTimeUnit.SelectedEnum = -2147483648
        Me.PalEnumComboTimeUnit.Size = New System.Drawing.Size(147, 20)
        Me.PalEnumComboTimeUnit.TabIndex = 14
        '
        'PalTextEditFormula
        '
        Me.TableLayoutPanelStandardOptimizationRuntime.SetColumnSpan(Me.PalTextEditFormula, 3)
        Me.PalTextEditFormula.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextEditFormula.Location = New System.Drawing.Point(204, 136)
        Me.PalTextEditFormula.Name = "PalTextEditFormula"
        Me.PalTextEditFormula.Size = New System.Drawing.Size(239, 20)
        Me.PalTextEditFormula.TabIndex = 26
        '
        'PalTextEditProgressMaximumChange
        '
        Me.TableLayoutPanelStandardOptimizationRuntime.SetColumnSpan(Me.PalTextEditProgressMaximumChange, 2)
        Me.PalTextEditProgressMaximumChange.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextEditProgressMaximumChange.Location = New System.Drawing.Point(338, 84)
        Me.PalTextEditProgressMaximumChange.Name = "PalTextEditProgressMaximumChange"
        Me.PalTextEditProgressMaximumChange.Size = New System.Drawing.Size(105, 20)
        Me.PalTextEditProgressMaximumChange.TabIndex = 20
        '
        'PalEnumComboProgressMaxChange
        '
        Me.PalEnumComboProgressMaxChange.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalEnumComboProgressMaxChange.Location = New System.Drawing.Point(204, 84)
        Me.PalEnumComboProgressMaxChange.Name = "PalEnumComboProgressMaxChange"
        Me.PalEnumComboProgressMaxChange.Properties.AutoComplete = False
        Me.PalEnumComboProgressMaxChange.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboProgressMaxChange.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalEnumComboProgressMaxChange.SelectedEnum = -2147483648
        Me.PalEnumComboProgressMaxChange.Size = New System.Drawing.Size(128, 20)
        Me.PalEnumComboProgressMaxChange.TabIndex = 18
        '
        'PalGroupControlEFOptimization
        '
        Me.PalGroupControlEFOptimization.Controls.Add(Me.TableLayoutPanelEFOptimizationRuntime)
        Me.PalGroupControlEFOptimization.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupControlEFOptimization.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupControlEFOptimization.Location = New System.Drawing.Point(0, 279)
        Me.PalGroupControlEFOptimization.Margin = New System.Windows.Forms.Padding(0, 0, 0, 8)
        Me.PalGroupControlEFOptimization.Name = "PalGroupControlEFOptimization"
        Me.PalGroupControlEFOptimization.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupControlEFOptimization.Size = New System.Drawing.Size(506, 203)
        Me.PalGroupControlEFOptimization.TabIndex = 30
        Me.PalGroupControlEFOptimization.Text = "Efficient Frontier Optimization"
        '
        'TableLayoutPanelEFOptimizationRuntime
        '
        Me.TableLayoutPanelEFOptimizationRuntime.ColumnCount = 5
        Me.TableLayoutPanelEFOptimizationRuntime.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 45.0!))
        Me.TableLayoutPanelEFOptimizationRuntime.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.TableLayoutPanelEFOptimizationRuntime.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.TableLayoutPanelEFOptimizationRuntime.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanelEFOptimizationRuntime.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 41.0!))
        Me.TableLayoutPanelEFOptimizationRuntime.Controls.Add(Me.PalTLPCheckEFTrialsPerConstraininfValue, 0, 0)
        Me.TableLayoutPanelEFOptimizationRuntime.Controls.Add(Me.PalTLPCheckEditEFTime, 0, 1)
        Me.TableLayoutPanelEFOptimizationRuntime.Controls.Add(Me.PalTLPCheckEditEFProgress, 0, 2)
        Me.TableLayoutPanelEFOptimizationRuntime.Controls.Add(Me.PalTLPLabelEFProgressMaximumChange, 0, 3)
        Me.TableLayoutPanelEFOptimizationRuntime.Controls.Add(Me.PalTLPLabelEFProgressNumberTrials, 0, 4)
        Me.TableLayoutPanelEFOptimizationRuntime.Controls.Add(Me.PalTextEditEFTrialsCount, 1, 0)
        Me.TableLayoutPanelEFOptimizationRuntime.Controls.Add(Me.PalTextEditEFTimeSpan, 1, 1)
        Me.TableLayoutPanelEFOptimizationRuntime.Controls.Add(Me.PalTextEditEFProgressTrialsCount, 1, 4)
        Me.TableLayoutPanelEFOptimizationRuntime.Controls.Add(Me.PalEnumComboEFTimeSpanUnit, 2, 1)
        Me.TableLayoutPanelEFOptimizationRuntime.Controls.Add(Me.PalTextEditEFProgressMaximumChange, 2, 3)
        Me.TableLayoutPanelEFOptimizationRuntime.Controls.Add(Me.PalEnumComboEFProgressMaxChange, 1, 3)
        Me.TableLayoutPanelEFOptimizationRuntime.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanelEFOptimizationRuntime.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanelEFOptimizationRuntime.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.TableLayoutPanelEFOptimizationRuntime.Name = "TableLayoutPanelEFOptimizationRuntime"
        Me.TableLayoutPanelEFOptimizationRuntime.RowCount = 5
        Me.TableLayoutPanelEFOptimizationRuntime.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelEFOptimizationRuntime.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelEFOptimizationRuntime.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelEFOptimizationRuntime.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelEFOptimizationRuntime.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelEFOptimizationRuntime.Size = New System.Drawing.Size(488, 133)
        Me.TableLayoutPanelEFOptimizationRuntime.TabIndex = 31
        '
        'PalTLPCheckEFTrialsPerConstraininfValue
        '
        Me.PalTLPCheckEFTrialsPerConstraininfValue.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckEFTrialsPerConstraininfValue.Location = New System.Drawing.Point(3, 4)
        Me.PalTLPCheckEFTrialsPerConstraininfValue.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckEFTrialsPerConstraininfValue.Name = "PalTLPCheckEFTrialsPerConstraininfValue"
        Me.PalTLPCheckEFTrialsPerConstraininfValue.Properties.Caption = "Trials per Constraining Value"
        Me.PalTLPCheckEFTrialsPerConstraininfValue.Size = New System.Drawing.Size(195, 20)
        Me.PalTLPCheckEFTrialsPerConstraininfValue.TabIndex = 32
        '
        'PalTLPCheckEditEFTime
        '
        Me.PalTLPCheckEditEFTime.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckEditEFTime.Location = New System.Drawing.Point(3, 31)
        Me.PalTLPCheckEditEFTime.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckEditEFTime.Name = "PalTLPCheckEditEFTime"
        Me.PalTLPCheckEditEFTime.Properties.Caption = "Time"
        Me.PalTLPCheckEditEFTime.Size = New System.Drawing.Size(195, 20)
        Me.PalTLPCheckEditEFTime.TabIndex = 35
        '
        'PalTLPCheckEditEFProgress
        '
        Me.PalTLPCheckEditEFProgress.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckEditEFProgress.Location = New System.Drawing.Point(3, 58)
        Me.PalTLPCheckEditEFProgress.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckEditEFProgress.Name = "PalTLPCheckEditEFProgress"
        Me.PalTLPCheckEditEFProgress.Properties.Caption = "Progress"
        Me.PalTLPCheckEditEFProgress.Size = New System.Drawing.Size(195, 20)
        Me.PalTLPCheckEditEFProgress.TabIndex = 40
        '
        'PalTLPLabelEFProgressMaximumChange
        '
        Me.PalTLPLabelEFProgressMaximumChange.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelEFProgressMaximumChange.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelEFProgressMaximumChange.Location = New System.Drawing.Point(22, 87)
        Me.PalTLPLabelEFProgressMaximumChange.Margin = New System.Windows.Forms.Padding(22, 6, 3, 3)
        Me.PalTLPLabelEFProgressMaximumChange.Name = "PalTLPLabelEFProgressMaximumChange"
        Me.PalTLPLabelEFProgressMaximumChange.Size = New System.Drawing.Size(84, 13)
        Me.PalTLPLabelEFProgressMaximumChange.TabIndex = 41
        Me.PalTLPLabelEFProgressMaximumChange.Text = "Maximum Change"
        '
        'PalTLPLabelEFProgressNumberTrials
        '
        Me.PalTLPLabelEFProgressNumberTrials.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelEFProgressNumberTrials.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelEFProgressNumberTrials.Location = New System.Drawing.Point(22, 113)
        Me.PalTLPLabelEFProgressNumberTrials.Margin = New System.Windows.Forms.Padding(22, 6, 3, 3)
        Me.PalTLPLabelEFProgressNumberTrials.Name = "PalTLPLabelEFProgressNumberTrials"
        Me.PalTLPLabelEFProgressNumberTrials.Size = New System.Drawing.Size(78, 13)
        Me.PalTLPLabelEFProgressNumberTrials.TabIndex = 46
        Me.PalTLPLabelEFProgressNumberTrials.Text = "Number of Trials"
        '
        'PalTextEditEFTrialsCount
        '
        Me.PalTextEditEFTrialsCount.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextEditEFTrialsCount.Location = New System.Drawing.Point(204, 3)
        Me.PalTextEditEFTrialsCount.Name = "PalTextEditEFTrialsCount"
        Me.PalTextEditEFTrialsCount.Size = New System.Drawing.Size(128, 20)
        Me.PalTextEditEFTrialsCount.TabIndex = 33
        '
        'PalTextEditEFTimeSpan
        '
        Me.PalTextEditEFTimeSpan.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextEditEFTimeSpan.Location = New System.Drawing.Point(204, 30)
        Me.PalTextEditEFTimeSpan.Name = "PalTextEditEFTimeSpan"
        Me.PalTextEditEFTimeSpan.Size = New System.Drawing.Size(128, 20)
        Me.PalTextEditEFTimeSpan.TabIndex = 36
        '
        'PalTextEditEFProgressTrialsCount
        '
        Me.PalTextEditEFProgressTrialsCount.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextEditEFProgressTrialsCount.Location = New System.Drawing.Point(204, 110)
        Me.PalTextEditEFProgressTrialsCount.Name = "PalTextEditEFProgressTrialsCount"
        Me.PalTextEditEFProgressTrialsCount.Size = New System.Drawing.Size(128, 20)
        Me.PalTextEditEFProgressTrialsCount.TabIndex = 47
        '
        'PalEnumComboEFTimeSpanUnit
        '
        Me.TableLayoutPanelEFOptimizationRuntime.SetColumnSpan(Me.PalEnumComboEFTimeSpanUnit, 3)
        Me.PalEnumComboEFTimeSpanUnit.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalEnumComboEFTimeSpanUnit.Location = New System.Drawing.Point(338, 30)
        Me.PalEnumComboEFTimeSpanUnit.Name = "PalEnumComboEFTimeSpanUnit"
        Me.PalEnumComboEFTimeSpanUnit.Properties.AutoComplete = False
        Me.PalEnumComboEFTimeSpanUnit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboEFTimeSpanUnit.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalEnumComboEFTimeSpanUnit.SelectedEnum = -2147483648
        Me.PalEnumComboEFTimeSpanUnit.Size = New System.Drawing.Size(147, 20)
        Me.PalEnumComboEFTimeSpanUnit.TabIndex = 38
        '
        'PalTextEditEFProgressMaximumChange
        '
        Me.TableLayoutPanelEFOptimizationRuntime.SetColumnSpan(Me.PalTextEditEFProgressMaximumChange, 2)
        Me.PalTextEditEFProgressMaximumChange.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextEditEFProgressMaximumChange.Location = New System.Drawing.Point(338, 84)
        Me.PalTextEditEFProgressMaximumChange.Name = "PalTextEditEFProgressMaximumChange"
        Me.PalTextEditEFProgressMaximumChange.Size = New System.Drawing.Size(105, 20)
        Me.PalTextEditEFProgressMaximumChange.TabIndex = 44
        '
        'PalEnumComboEFProgressMaxChange
        '
        Me.PalEnumComboEFProgressMaxChange.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalEnumComboEFProgressMaxChange.Location = New System.Drawing.Point(204, 84)
        Me.PalEnumComboEFProgressMaxChange.Name = "PalEnumComboEFProgressMaxChange"
        Me.PalEnumComboEFProgressMaxChange.Properties.AutoComplete = False
        Me.PalEnumComboEFProgressMaxChange.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboEFProgressMaxChange.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalEnumComboEFProgressMaxChange.SelectedEnum = -2147483648
        Me.PalEnumComboEFProgressMaxChange.Size = New System.Drawing.Size(128, 20)
        Me.PalEnumComboEFProgressMaxChange.TabIndex = 42
        '
        'DXTabPageAdvanced
        '
        Me.DXTabPageAdvanced.Controls.Add(Me.TableLayoutPanelAdvancedOptions)
        Me.DXTabPageAdvanced.Name = "DXTabPageAdvanced"
        Me.DXTabPageAdvanced.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageAdvanced.Size = New System.Drawing.Size(516, 500)
        Me.DXTabPageAdvanced.Text = "Advanced"
        '
        'TableLayoutPanelAdvancedOptions
        '
        Me.TableLayoutPanelAdvancedOptions.ColumnCount = 1
        Me.TableLayoutPanelAdvancedOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelAdvancedOptions.Controls.Add(Me.PalGroupControlDuringOptimization, 0, 2)
        Me.TableLayoutPanelAdvancedOptions.Controls.Add(Me.PalGroupControlEngineSettings, 0, 1)
        Me.TableLayoutPanelAdvancedOptions.Controls.Add(Me.PalGroupControlRunExcelMacro, 0, 0)
        Me.TableLayoutPanelAdvancedOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelAdvancedOptions.Location = New System.Drawing.Point(5, 5)
        Me.TableLayoutPanelAdvancedOptions.Name = "TableLayoutPanelAdvancedOptions"
        Me.TableLayoutPanelAdvancedOptions.RowCount = 3
        Me.TableLayoutPanelAdvancedOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelAdvancedOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelAdvancedOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelAdvancedOptions.Size = New System.Drawing.Size(506, 490)
        Me.TableLayoutPanelAdvancedOptions.TabIndex = 50
        '
        'PalGroupControlDuringOptimization
        '
        Me.PalGroupControlDuringOptimization.Controls.Add(Me.TableLayoutPanelMultipleCPUsOptions)
        Me.PalGroupControlDuringOptimization.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupControlDuringOptimization.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupControlDuringOptimization.Location = New System.Drawing.Point(0, 344)
        Me.PalGroupControlDuringOptimization.Margin = New System.Windows.Forms.Padding(0, 0, 0, 8)
        Me.PalGroupControlDuringOptimization.Name = "PalGroupControlDuringOptimization"
        Me.PalGroupControlDuringOptimization.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupControlDuringOptimization.Size = New System.Drawing.Size(506, 91)
        Me.PalGroupControlDuringOptimization.TabIndex = 82
        Me.PalGroupControlDuringOptimization.Text = "During Optimization"
        '
        'TableLayoutPanelMultipleCPUsOptions
        '
        Me.TableLayoutPanelMultipleCPUsOptions.ColumnCount = 2
        Me.TableLayoutPanelMultipleCPUsOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanelMultipleCPUsOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanelMultipleCPUsOptions.Controls.Add(Me.PalTLPCheckEditShowExcelRecalculation, 0, 1)
        Me.TableLayoutPanelMultipleCPUsOptions.Controls.Add(Me.PalTLPCheckEditMinimizeExcel, 0, 0)
        Me.TableLayoutPanelMultipleCPUsOptions.Controls.Add(Me.PalEnumComboEditRecalculations, 1, 1)
        Me.TableLayoutPanelMultipleCPUsOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanelMultipleCPUsOptions.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanelMultipleCPUsOptions.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.TableLayoutPanelMultipleCPUsOptions.Name = "TableLayoutPanelMultipleCPUsOptions"
        Me.TableLayoutPanelMultipleCPUsOptions.RowCount = 3
        Me.TableLayoutPanelMultipleCPUsOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelMultipleCPUsOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelMultipleCPUsOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelMultipleCPUsOptions.Size = New System.Drawing.Size(488, 56)
        Me.TableLayoutPanelMultipleCPUsOptions.TabIndex = 83
        '
        'PalTLPCheckEditShowExcelRecalculation
        '
        Me.PalTLPCheckEditShowExcelRecalculation.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckEditShowExcelRecalculation.Location = New System.Drawing.Point(3, 31)
        Me.PalTLPCheckEditShowExcelRecalculation.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckEditShowExcelRecalculation.Name = "PalTLPCheckEditShowExcelRecalculation"
        Me.PalTLPCheckEditShowExcelRecalculation.Properties.Caption = "Show Excel Recalculations"
        Me.PalTLPCheckEditShowExcelRecalculation.Size = New System.Drawing.Size(238, 20)
        Me.PalTLPCheckEditShowExcelRecalculation.TabIndex = 85
        '
        'PalTLPCheckEditMinimizeExcel
        '
        Me.TableLayoutPanelMultipleCPUsOptions.SetColumnSpan(Me.PalTLPCheckEditMinimizeExcel, 2)
        Me.PalTLPCheckEditMinimizeExcel.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckEditMinimizeExcel.Location = New System.Drawing.Point(3, 4)
        Me.PalTLPCheckEditMinimizeExcel.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckEditMinimizeExcel.Name = "PalTLPCheckEditMinimizeExcel"
        Me.PalTLPCheckEditMinimizeExcel.Properties.Caption = "Use Multiple CPUs During Optimizations"
        Me.PalTLPCheckEditMinimizeExcel.Size = New System.Drawing.Size(482, 20)
        Me.PalTLPCheckEditMinimizeExcel.TabIndex = 84
        '
        'PalEnumComboEditRecalculations
        '
        Me.PalEnumComboEditRecalculations.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalEnumComboEditRecalculations.Location = New System.Drawing.Point(247, 30)
        Me.PalEnumComboEditRecalculations.Name = "PalEnumComboEditRecalculations"
        Me.PalEnumComboEditRecalculations.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboEditRecalculations.SelectedEnum = -2147483648
        Me.PalEnumComboEditRecalculations.Size = New System.Drawing.Size(238, 20)
        Me.PalEnumComboEditRecalculations.TabIndex = 86
        '
        'PalGroupControlEngineSettings
        '
        Me.PalGroupControlEngineSettings.Controls.Add(Me.TableLayoutPanelOptimizationEngineOptions)
        Me.PalGroupControlEngineSettings.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupControlEngineSettings.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupControlEngineSettings.Location = New System.Drawing.Point(0, 179)
        Me.PalGroupControlEngineSettings.Margin = New System.Windows.Forms.Padding(0, 0, 0, 8)
        Me.PalGroupControlEngineSettings.Name = "PalGroupControlEngineSettings"
        Me.PalGroupControlEngineSettings.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupControlEngineSettings.Size = New System.Drawing.Size(506, 177)
        Me.PalGroupControlEngineSettings.TabIndex = 68
        Me.PalGroupControlEngineSettings.Text = "Engine"
        '
        'TableLayoutPanelOptimizationEngineOptions
        '
        Me.TableLayoutPanelOptimizationEngineOptions.ColumnCount = 2
        Me.TableLayoutPanelOptimizationEngineOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanelOptimizationEngineOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanelOptimizationEngineOptions.Controls.Add(Me.PalComboEditRandomInitialSeed, 1, 0)
        Me.TableLayoutPanelOptimizationEngineOptions.Controls.Add(Me.PalTLPLabelRandomInitialSeed, 0, 0)
        Me.TableLayoutPanelOptimizationEngineOptions.Controls.Add(Me.PalComboEditGAMutationRate, 1, 4)
        Me.TableLayoutPanelOptimizationEngineOptions.Controls.Add(Me.PalTLPLabelGAMutationRate, 0, 4)
        Me.TableLayoutPanelOptimizationEngineOptions.Controls.Add(Me.PalTextEditGACrossoverRate, 1, 3)
        Me.TableLayoutPanelOptimizationEngineOptions.Controls.Add(Me.PalTLPLabelGACrossoverRate, 0, 3)
        Me.TableLayoutPanelOptimizationEngineOptions.Controls.Add(Me.PalTLPLabelGAPopulationSize, 0, 2)
        Me.TableLayoutPanelOptimizationEngineOptions.Controls.Add(Me.PalTextEditGAPopulationSize, 1, 2)
        Me.TableLayoutPanelOptimizationEngineOptions.Controls.Add(Me.PalTLPLabelOptimizationEngine, 0, 1)
        Me.TableLayoutPanelOptimizationEngineOptions.Controls.Add(Me.PalEnumComboOptimizationEngine, 1, 1)
        Me.TableLayoutPanelOptimizationEngineOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanelOptimizationEngineOptions.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanelOptimizationEngineOptions.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.TableLayoutPanelOptimizationEngineOptions.Name = "TableLayoutPanelOptimizationEngineOptions"
        Me.TableLayoutPanelOptimizationEngineOptions.RowCount = 5
        Me.TableLayoutPanelOptimizationEngineOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelOptimizationEngineOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelOptimizationEngineOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelOptimizationEngineOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelOptimizationEngineOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelOptimizationEngineOptions.Size = New System.Drawing.Size(488, 134)
        Me.TableLayoutPanelOptimizationEngineOptions.TabIndex = 69
        '
        'PalComboEditGAMutationRate
        '
        Me.PalComboEditGAMutationRate.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalComboEditGAMutationRate.Location = New System.Drawing.Point(247, 107)
        Me.PalComboEditGAMutationRate.Name = "PalComboEditGAMutationRate"
        Me.PalComboEditGAMutationRate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboEditGAMutationRate.Size = New System.Drawing.Size(238, 20)
        Me.PalComboEditGAMutationRate.TabIndex = 80
        '
        'PalTLPLabelGAMutationRate
        '
        Me.PalTLPLabelGAMutationRate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelGAMutationRate.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelGAMutationRate.Location = New System.Drawing.Point(3, 110)
        Me.PalTLPLabelGAMutationRate.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelGAMutationRate.Name = "PalTLPLabelGAMutationRate"
        Me.PalTLPLabelGAMutationRate.Size = New System.Drawing.Size(238, 13)
        Me.PalTLPLabelGAMutationRate.TabIndex = 79
        Me.PalTLPLabelGAMutationRate.Text = "Mutation Rate"
        '
        'PalTextEditGACrossoverRate
        '
        Me.PalTextEditGACrossoverRate.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextEditGACrossoverRate.Location = New System.Drawing.Point(247, 81)
        Me.PalTextEditGACrossoverRate.Name = "PalTextEditGACrossoverRate"
        Me.PalTextEditGACrossoverRate.Size = New System.Drawing.Size(238, 20)
        Me.PalTextEditGACrossoverRate.TabIndex = 77
        '
        'PalTLPLabelGACrossoverRate
        '
        Me.PalTLPLabelGACrossoverRate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelGACrossoverRate.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelGACrossoverRate.Location = New System.Drawing.Point(3, 84)
        Me.PalTLPLabelGACrossoverRate.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelGACrossoverRate.Name = "PalTLPLabelGACrossoverRate"
        Me.PalTLPLabelGACrossoverRate.Size = New System.Drawing.Size(238, 13)
        Me.PalTLPLabelGACrossoverRate.TabIndex = 76
        Me.PalTLPLabelGACrossoverRate.Text = "Crossover Rate"
        '
        'PalTLPLabelGAPopulationSize
        '
        Me.PalTLPLabelGAPopulationSize.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelGAPopulationSize.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelGAPopulationSize.Location = New System.Drawing.Point(3, 58)
        Me.PalTLPLabelGAPopulationSize.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelGAPopulationSize.Name = "PalTLPLabelGAPopulationSize"
        Me.PalTLPLabelGAPopulationSize.Size = New System.Drawing.Size(238, 13)
        Me.PalTLPLabelGAPopulationSize.TabIndex = 73
        Me.PalTLPLabelGAPopulationSize.Text = "Population Size"
        '
        'PalTextEditGAPopulationSize
        '
        Me.PalTextEditGAPopulationSize.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextEditGAPopulationSize.Location = New System.Drawing.Point(247, 55)
        Me.PalTextEditGAPopulationSize.Name = "PalTextEditGAPopulationSize"
        Me.PalTextEditGAPopulationSize.Size = New System.Drawing.Size(238, 20)
        Me.PalTextEditGAPopulationSize.TabIndex = 74
        '
        'PalTLPLabelOptimizationEngine
        '
        Me.PalTLPLabelOptimizationEngine.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelOptimizationEngine.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelOptimizationEngine.Location = New System.Drawing.Point(3, 32)
        Me.PalTLPLabelOptimizationEngine.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelOptimizationEngine.Name = "PalTLPLabelOptimizationEngine"
        Me.PalTLPLabelOptimizationEngine.Size = New System.Drawing.Size(94, 13)
        Me.PalTLPLabelOptimizationEngine.TabIndex = 70
        Me.PalTLPLabelOptimizationEngine.Text = "Optimization Engine"
        '
        'PalEnumComboOptimizationEngine
        '
        Me.PalEnumComboOptimizationEngine.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalEnumComboOptimizationEngine.Location = New System.Drawing.Point(247, 29)
        Me.PalEnumComboOptimizationEngine.Name = "PalEnumComboOptimizationEngine"
        Me.PalEnumComboOptimizationEngine.Properties.AutoComplete = False
        Me.PalEnumComboOptimizationEngine.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboOptimizationEngine.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalEnumComboOptimizationEngine.SelectedEnum = -2147483648
        Me.PalEnumComboOptimizationEngine.Size = New System.Drawing.Size(238, 20)
        Me.PalEnumComboOptimizationEngine.TabIndex = 71
        '
        'PalGroupControlRunExcelMacro
        '
        Me.PalGroupControlRunExcelMacro.CaptionImageOptions.Location = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupControlRunExcelMacro.CaptionImageOptions.SvgImage = CType(resources.GetObject("PalGroupControlRunExcelMacro.CaptionImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.PalGroupControlRunExcelMacro.CaptionImageOptions.SvgImageColorizationMode = DevExpress.Utils.SvgImageColorizationMode.Full
        Me.PalGroupControlRunExcelMacro.CaptionImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.PalGroupControlRunExcelMacro.Controls.Add(Me.TableLayoutPanelRunExcelMacro)
        Me.PalGroupControlRunExcelMacro.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupControlRunExcelMacro.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupControlRunExcelMacro.Location = New System.Drawing.Point(0, 0)
        Me.PalGroupControlRunExcelMacro.Margin = New System.Windows.Forms.Padding(0, 0, 0, 8)
        Me.PalGroupControlRunExcelMacro.Name = "PalGroupControlRunExcelMacro"
        Me.PalGroupControlRunExcelMacro.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupControlRunExcelMacro.Size = New System.Drawing.Size(506, 171)
        Me.PalGroupControlRunExcelMacro.TabIndex = 51
        Me.PalGroupControlRunExcelMacro.Text = "Run an Excel Macro"
        '
        'TableLayoutPanelRunExcelMacro
        '
        Me.TableLayoutPanelRunExcelMacro.ColumnCount = 2
        Me.TableLayoutPanelRunExcelMacro.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanelRunExcelMacro.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanelRunExcelMacro.Controls.Add(Me.PalTextEditBeforeRecalculationTrialMacroName, 1, 1)
        Me.TableLayoutPanelRunExcelMacro.Controls.Add(Me.PalTLPCheckEditAfterRecalculationTrial, 0, 2)
        Me.TableLayoutPanelRunExcelMacro.Controls.Add(Me.PalTLPCheckEditBeforeRecalculationTrial, 0, 1)
        Me.TableLayoutPanelRunExcelMacro.Controls.Add(Me.PalTLPCheckEditAtStartOptimization, 0, 0)
        Me.TableLayoutPanelRunExcelMacro.Controls.Add(Me.PalTextEditAtStartOptimizationMacroName, 1, 0)
        Me.TableLayoutPanelRunExcelMacro.Controls.Add(Me.PalTextEditAfterStoringOutputMacroName, 1, 3)
        Me.TableLayoutPanelRunExcelMacro.Controls.Add(Me.PalTextEditEndOptimizationMacroName, 1, 4)
        Me.TableLayoutPanelRunExcelMacro.Controls.Add(Me.PalTLPCheckEditAfterStoringOutput, 0, 3)
        Me.TableLayoutPanelRunExcelMacro.Controls.Add(Me.PalTLPCheckEditAtEndOptimization, 0, 4)
        Me.TableLayoutPanelRunExcelMacro.Controls.Add(Me.PalTextEditAfterRecalculationTrialMacroName, 1, 2)
        Me.TableLayoutPanelRunExcelMacro.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanelRunExcelMacro.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanelRunExcelMacro.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.TableLayoutPanelRunExcelMacro.Name = "TableLayoutPanelRunExcelMacro"
        Me.TableLayoutPanelRunExcelMacro.RowCount = 5
        Me.TableLayoutPanelRunExcelMacro.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelRunExcelMacro.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelRunExcelMacro.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelRunExcelMacro.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelRunExcelMacro.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelRunExcelMacro.Size = New System.Drawing.Size(488, 137)
        Me.TableLayoutPanelRunExcelMacro.TabIndex = 52
        '
        'PalTextEditBeforeRecalculationTrialMacroName
        '
        Me.PalTextEditBeforeRecalculationTrialMacroName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextEditBeforeRecalculationTrialMacroName.Location = New System.Drawing.Point(247, 30)
        Me.PalTextEditBeforeRecalculationTrialMacroName.Name = "PalTextEditBeforeRecalculationTrialMacroName"
        Me.PalTextEditBeforeRecalculationTrialMacroName.Size = New System.Drawing.Size(238, 20)
        Me.PalTextEditBeforeRecalculationTrialMacroName.TabIndex = 57
        '
        'PalTLPCheckEditAfterRecalculationTrial
        '
        Me.PalTLPCheckEditAfterRecalculationTrial.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckEditAfterRecalculationTrial.Location = New System.Drawing.Point(3, 58)
        Me.PalTLPCheckEditAfterRecalculationTrial.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckEditAfterRecalculationTrial.Name = "PalTLPCheckEditAfterRecalculationTrial"
        Me.PalTLPCheckEditAfterRecalculationTrial.Properties.Caption = "After Recalculation of each Trial"
        Me.PalTLPCheckEditAfterRecalculationTrial.Size = New System.Drawing.Size(238, 20)
        Me.PalTLPCheckEditAfterRecalculationTrial.TabIndex = 59
        '
        'PalTLPCheckEditBeforeRecalculationTrial
        '
        Me.PalTLPCheckEditBeforeRecalculationTrial.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckEditBeforeRecalculationTrial.Location = New System.Drawing.Point(3, 31)
        Me.PalTLPCheckEditBeforeRecalculationTrial.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckEditBeforeRecalculationTrial.Name = "PalTLPCheckEditBeforeRecalculationTrial"
        Me.PalTLPCheckEditBeforeRecalculationTrial.Properties.Caption = "Before Recalculation of each Trial"
        Me.PalTLPCheckEditBeforeRecalculationTrial.Size = New System.Drawing.Size(238, 20)
        Me.PalTLPCheckEditBeforeRecalculationTrial.TabIndex = 56
        '
        'PalTLPCheckEditAtStartOptimization
        '
        Me.PalTLPCheckEditAtStartOptimization.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckEditAtStartOptimization.Location = New System.Drawing.Point(3, 4)
        Me.PalTLPCheckEditAtStartOptimization.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckEditAtStartOptimization.Name = "PalTLPCheckEditAtStartOptimization"
        Me.PalTLPCheckEditAtStartOptimization.Properties.Caption = "At Start of Optimization"
        Me.PalTLPCheckEditAtStartOptimization.Size = New System.Drawing.Size(238, 20)
        Me.PalTLPCheckEditAtStartOptimization.TabIndex = 53
        '
        'PalTextEditAtStartOptimizationMacroName
        '
        Me.PalTextEditAtStartOptimizationMacroName.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextEditAtStartOptimizationMacroName.Location = New System.Drawing.Point(247, 3)
        Me.PalTextEditAtStartOptimizationMacroName.Name = "PalTextEditAtStartOptimizationMacroName"
        Me.PalTextEditAtStartOptimizationMacroName.Size = New System.Drawing.Size(238, 20)
        Me.PalTextEditAtStartOptimizationMacroName.TabIndex = 54
        '
        'PalTextEditAfterStoringOutputMacroName
        '
        Me.PalTextEditAfterStoringOutputMacroName.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextEditAfterStoringOutputMacroName.Location = New System.Drawing.Point(247, 84)
        Me.PalTextEditAfterStoringOutputMacroName.Name = "PalTextEditAfterStoringOutputMacroName"
        Me.PalTextEditAfterStoringOutputMacroName.Size = New System.Drawing.Size(238, 20)
        Me.PalTextEditAfterStoringOutputMacroName.TabIndex = 63
        '
        'PalTextEditEndOptimizationMacroName
        '
        Me.PalTextEditEndOptimizationMacroName.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextEditEndOptimizationMacroName.Location = New System.Drawing.Point(247, 111)
        Me.PalTextEditEndOptimizationMacroName.Name = "PalTextEditEndOptimizationMacroName"
        Me.PalTextEditEndOptimizationMacroName.Size = New System.Drawing.Size(238, 20)
        Me.PalTextEditEndOptimizationMacroName.TabIndex = 66
        '
        'PalTLPCheckEditAfterStoringOutput
        '
        Me.PalTLPCheckEditAfterStoringOutput.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckEditAfterStoringOutput.Location = New System.Drawing.Point(3, 85)
        Me.PalTLPCheckEditAfterStoringOutput.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckEditAfterStoringOutput.Name = "PalTLPCheckEditAfterStoringOutput"
        Me.PalTLPCheckEditAfterStoringOutput.Properties.Caption = "After Storing Output"
        Me.PalTLPCheckEditAfterStoringOutput.Size = New System.Drawing.Size(238, 20)
        Me.PalTLPCheckEditAfterStoringOutput.TabIndex = 62
        '
        'PalTLPCheckEditAtEndOptimization
        '
        Me.PalTLPCheckEditAtEndOptimization.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckEditAtEndOptimization.Location = New System.Drawing.Point(3, 112)
        Me.PalTLPCheckEditAtEndOptimization.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckEditAtEndOptimization.Name = "PalTLPCheckEditAtEndOptimization"
        Me.PalTLPCheckEditAtEndOptimization.Properties.Caption = "At End of Optimization"
        Me.PalTLPCheckEditAtEndOptimization.Size = New System.Drawing.Size(238, 20)
        Me.PalTLPCheckEditAtEndOptimization.TabIndex = 65
        '
        'PalTextEditAfterRecalculationTrialMacroName
        '
        Me.PalTextEditAfterRecalculationTrialMacroName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextEditAfterRecalculationTrialMacroName.Location = New System.Drawing.Point(247, 57)
        Me.PalTextEditAfterRecalculationTrialMacroName.Name = "PalTextEditAfterRecalculationTrialMacroName"
        Me.PalTextEditAfterRecalculationTrialMacroName.Size = New System.Drawing.Size(238, 20)
        Me.PalTextEditAfterRecalculationTrialMacroName.TabIndex = 60
        '
        'PanelControl1
        '
        Me.PanelControl1.AutoSize = True
        Me.PanelControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelControl1.Location = New System.Drawing.Point(24, 0)
        Me.PanelControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(4, 0)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(407, 0)
        Me.PanelControl1.TabIndex = 94
        '
        'DXDropDownButtonDefaults
        '
        Me.DXDropDownButtonDefaults.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropDownButtonDefaults.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
        Me.DXDropDownButtonDefaults.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DXDropDownButtonDefaults.Location = New System.Drawing.Point(28, 0)
        Me.DXDropDownButtonDefaults.Name = "DXDropDownButtonDefaults"
        Me.DXDropDownButtonDefaults.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonDefaults.TabIndex = 91
        '
        'DXPanelSeparator3
        '
        Me.DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator3.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator3.Location = New System.Drawing.Point(24, 0)
        Me.DXPanelSeparator3.Name = "DXPanelSeparator3"
        Me.DXPanelSeparator3.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator3.TabIndex = 90
        '
        'PalTLPLabelRandomInitialSeed
        '
        Me.PalTLPLabelRandomInitialSeed.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelRandomInitialSeed.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelRandomInitialSeed.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelRandomInitialSeed.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelRandomInitialSeed.Name = "PalTLPLabelRandomInitialSeed"
        Me.PalTLPLabelRandomInitialSeed.Size = New System.Drawing.Size(53, 13)
        Me.PalTLPLabelRandomInitialSeed.TabIndex = 81
        Me.PalTLPLabelRandomInitialSeed.Text = "Initial Seed"
        '
        'PalComboEditRandomInitialSeed
        '
        Me.PalComboEditRandomInitialSeed.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalComboEditRandomInitialSeed.Location = New System.Drawing.Point(247, 3)
        Me.PalComboEditRandomInitialSeed.Name = "PalComboEditRandomInitialSeed"
        Me.PalComboEditRandomInitialSeed.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboEditRandomInitialSeed.Size = New System.Drawing.Size(238, 20)
        Me.PalComboEditRandomInitialSeed.TabIndex = 82
        '
        'OptimizationSettingsDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(528, 562)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "OptimizationSettingsDialog"
        Me.Text = "Evolver - Optimization Settings"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.XtraTabControlOptimizationSettings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControlOptimizationSettings.ResumeLayout(False)
        Me.DXTabPageRuntime.ResumeLayout(False)
        Me.TableLayoutPanelRuntime.ResumeLayout(False)
        CType(Me.PalGroupControlStandardOptimization, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupControlStandardOptimization.ResumeLayout(False)
        Me.TableLayoutPanelStandardOptimizationRuntime.ResumeLayout(False)
        Me.TableLayoutPanelStandardOptimizationRuntime.PerformLayout()
        CType(Me.PalTLPCheckTrials.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckTime.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckProgress.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckFormulaStoppingCondition.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEditTrialsCount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEditTimeSpan.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEditProgressTrialsCount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckStopOnError.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumComboTimeUnit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEditFormula.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEditProgressMaximumChange.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumComboProgressMaxChange.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupControlEFOptimization, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupControlEFOptimization.ResumeLayout(False)
        Me.TableLayoutPanelEFOptimizationRuntime.ResumeLayout(False)
        Me.TableLayoutPanelEFOptimizationRuntime.PerformLayout()
        CType(Me.PalTLPCheckEFTrialsPerConstraininfValue.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckEditEFTime.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckEditEFProgress.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEditEFTrialsCount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEditEFTimeSpan.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEditEFProgressTrialsCount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumComboEFTimeSpanUnit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEditEFProgressMaximumChange.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumComboEFProgressMaxChange.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabPageAdvanced.ResumeLayout(False)
        Me.TableLayoutPanelAdvancedOptions.ResumeLayout(False)
        CType(Me.PalGroupControlDuringOptimization, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupControlDuringOptimization.ResumeLayout(False)
        Me.TableLayoutPanelMultipleCPUsOptions.ResumeLayout(False)
        CType(Me.PalTLPCheckEditShowExcelRecalculation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckEditMinimizeExcel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumComboEditRecalculations.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupControlEngineSettings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupControlEngineSettings.ResumeLayout(False)
        Me.TableLayoutPanelOptimizationEngineOptions.ResumeLayout(False)
        Me.TableLayoutPanelOptimizationEngineOptions.PerformLayout()
        CType(Me.PalComboEditGAMutationRate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEditGACrossoverRate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEditGAPopulationSize.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumComboOptimizationEngine.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupControlRunExcelMacro, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupControlRunExcelMacro.ResumeLayout(False)
        Me.TableLayoutPanelRunExcelMacro.ResumeLayout(False)
        CType(Me.PalTextEditBeforeRecalculationTrialMacroName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckEditAfterRecalculationTrial.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckEditBeforeRecalculationTrial.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckEditAtStartOptimization.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEditAtStartOptimizationMacroName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEditAfterStoringOutputMacroName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEditEndOptimizationMacroName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckEditAfterStoringOutput.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckEditAtEndOptimization.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEditAfterRecalculationTrialMacroName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalComboEditRandomInitialSeed.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
