Partial Class OptWatcherWindow
    Inherits DT.CoreUI.GalvatorForm
    Implements Progress.IOptWatcherWindowStopped

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TableLayoutPanelMain = New System.Windows.Forms.TableLayoutPanel()
        Me.DXTabControlWatcher = New DevExpress.XtraTab.XtraTabControl()
        Me.DXTabPageProgress = New DevExpress.XtraTab.XtraTabPage()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGraphLastTrials_ProgressConstrainingValues = New DT.Graphing.GraphControl()
        Me.PalGraphAllTrials_EfficientFrontier = New DT.Graphing.GraphControl()
        Me.DXTabPageSummary = New DevExpress.XtraTab.XtraTabPage()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPLabelAdjustableCellValues = New DT.CoreUI.PalTLPLabel()
        Me.DXGridSummary = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewSummary = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DXTabPageLog = New DevExpress.XtraTab.XtraTabPage()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.DXGridLog = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewLog = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.PalTLPLabelLogTrials = New DT.CoreUI.PalTLPLabel()
        Me.PalEnumComboLogTrials = New DT.CoreUI.PalEnumCombo()
        Me.DXTabPagePopulation = New DevExpress.XtraTab.XtraTabPage()
        Me.DXGridPopulation = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewPopulation = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DXTabPageDiversity = New DevExpress.XtraTab.XtraTabPage()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPLabelDiversityLegend = New DT.CoreUI.PalTLPLabel()
        Me.populationcolorgraph = New System.Windows.Forms.PictureBox()
        Me.DXTabPageConstraintSolver = New DevExpress.XtraTab.XtraTabPage()
        Me.TableLayoutPanelConstraintSolver = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPLabelHardConstraints = New DT.CoreUI.PalTLPLabel()
        Me.DXGridControlConstraintSolver = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewConstraintSolver = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DXTabPageStoppingOptions = New DevExpress.XtraTab.XtraTabPage()
        Me.PalGroupStoppingOptions = New DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanelStoppingOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPCheckEditConstraintSolverSeed = New DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPLabelOptimizationCompletedLegend = New DT.CoreUI.PalTLPLabel()
        Me.PalTLPCheckEditRestoreOriginalAdjustableCellValues = New DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPLabelRestorOriginalValuesLegend = New DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelReportsToGenerate = New DT.CoreUI.PalTLPLabel()
        Me.PalEnumReportsGenerateIn = New DT.CoreUI.PalEnumCombo()
        Me.PalTLPCheckEditOptimizationSummary = New DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckEditLogAllTrials = New DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckEditLogProgressSteps = New DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPLabelRandomNumberConstraintSolver = New DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelOptimizationStatus = New DT.CoreUI.PalTLPLabel()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.DXButtonOK = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButtonHideWatcher = New DevExpress.XtraEditors.SimpleButton()
        Me.PanelControl2 = New DevExpress.XtraEditors.PanelControl()
        Me.DXButtonHelp = New DevExpress.XtraEditors.SimpleButton()
        Me.DXCheckButtonStart = New DevExpress.XtraEditors.CheckButton()
        Me.DXPanelSeparatorStartPause = New DevExpress.XtraEditors.PanelControl()
        Me.DXCheckButtonPause = New DevExpress.XtraEditors.CheckButton()
        Me.DXPanelSeparatorPauseStop = New DevExpress.XtraEditors.PanelControl()
        Me.DXCheckButtonStop = New DevExpress.XtraEditors.CheckButton()
        Me.UpdateTimer = New System.Windows.Forms.Timer(Me.components)
        Me.DXPanelMain = New DevExpress.XtraEditors.PanelControl()
        Me.TimerForColorGraph = New System.Windows.Forms.Timer(Me.components)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanelMain.SuspendLayout()
        CType(Me.DXTabControlWatcher, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabControlWatcher.SuspendLayout()
        Me.DXTabPageProgress.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.DXTabPageSummary.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.DXGridSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabPageLog.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.DXGridLog, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewLog, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalEnumComboLogTrials.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabPagePopulation.SuspendLayout()
        CType(Me.DXGridPopulation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewPopulation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabPageDiversity.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        CType(Me.populationcolorgraph, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabPageConstraintSolver.SuspendLayout()
        Me.TableLayoutPanelConstraintSolver.SuspendLayout()
        CType(Me.DXGridControlConstraintSolver, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewConstraintSolver, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabPageStoppingOptions.SuspendLayout()
        CType(Me.PalGroupStoppingOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupStoppingOptions.SuspendLayout()
        Me.TableLayoutPanelStoppingOptions.SuspendLayout()
        CType(Me.PalTLPCheckEditConstraintSolverSeed.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckEditRestoreOriginalAdjustableCellValues.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalEnumReportsGenerateIn.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckEditOptimizationSummary.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckEditLogAllTrials.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckEditLogProgressSteps.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparatorStartPause, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparatorPauseStop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Controls.Add(Me.DXPanelMain)
        Me.DXPanelRoot.Controls.Add(Me.PanelControl1)
        Me.DXPanelRoot.Padding = New System.Windows.Forms.Padding(5)
        Me.DXPanelRoot.Size = New System.Drawing.Size(767, 439)
        Me.DXPanelRoot.TabIndex = 1
        '
        'TableLayoutPanelMain
        '
        Me.TableLayoutPanelMain.ColumnCount = 1
        Me.TableLayoutPanelMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelMain.Controls.Add(Me.DXTabControlWatcher, 0, 0)
        Me.TableLayoutPanelMain.Controls.Add(Me.PalTLPLabelOptimizationStatus, 0, 1)
        Me.TableLayoutPanelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelMain.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanelMain.Name = "TableLayoutPanelMain"
        Me.TableLayoutPanelMain.RowCount = 2
        Me.TableLayoutPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelMain.Size = New System.Drawing.Size(757, 403)
        Me.TableLayoutPanelMain.TabIndex = 3
        '
        'DXTabControlWatcher
        '
        Me.DXTabControlWatcher.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXTabControlWatcher.Location = New System.Drawing.Point(3, 3)
        Me.DXTabControlWatcher.Name = "DXTabControlWatcher"
        Me.DXTabControlWatcher.SelectedTabPage = Me.DXTabPageProgress
        Me.DXTabControlWatcher.Size = New System.Drawing.Size(751, 375)
        Me.DXTabControlWatcher.TabIndex = 4
        Me.DXTabControlWatcher.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.DXTabPageProgress, Me.DXTabPageSummary, Me.DXTabPageLog, Me.DXTabPagePopulation, Me.DXTabPageDiversity, Me.DXTabPageConstraintSolver, Me.DXTabPageStoppingOptions})
        '
        'DXTabPageProgress
        '
        Me.DXTabPageProgress.Controls.Add(Me.TableLayoutPanel1)
        Me.DXTabPageProgress.Name = "DXTabPageProgress"
        Me.DXTabPageProgress.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageProgress.Size = New System.Drawing.Size(749, 350)
        Me.DXTabPageProgress.Text = "Progress"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.PalGraphLastTrials_ProgressConstrainingValues, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.PalGraphAllTrials_EfficientFrontier, 1, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(5, 5)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(739, 340)
        Me.TableLayoutPanel1.TabIndex = 6
        '
        'PalGraphLastTrials_ProgressConstrainingValues
        '
        Me.PalGraphLastTrials_ProgressConstrainingValues.BackColor = System.Drawing.Color.White
        Me.PalGraphLastTrials_ProgressConstrainingValues.ChartInExcelEnabled = False
        Me.PalGraphLastTrials_ProgressConstrainingValues.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGraphLastTrials_ProgressConstrainingValues.Graph = Nothing
        Me.PalGraphLastTrials_ProgressConstrainingValues.HelpFilePath = ""
        Me.PalGraphLastTrials_ProgressConstrainingValues.InfoPanelEnabled = True
        Me.PalGraphLastTrials_ProgressConstrainingValues.InfoPanelRememberView = True
        Me.PalGraphLastTrials_ProgressConstrainingValues.Location = New System.Drawing.Point(3, 3)
        Me.PalGraphLastTrials_ProgressConstrainingValues.Name = "PalGraphLastTrials_ProgressConstrainingValues"
        Me.PalGraphLastTrials_ProgressConstrainingValues.Redraw = True
        Me.PalGraphLastTrials_ProgressConstrainingValues.RightClickEnabled = True
        Me.PalGraphLastTrials_ProgressConstrainingValues.Size = New System.Drawing.Size(363, 334)
        Me.PalGraphLastTrials_ProgressConstrainingValues.TabIndex = 7
        '
        'PalGraphAllTrials_EfficientFrontier
        '
        Me.PalGraphAllTrials_EfficientFrontier.BackColor = System.Drawing.Color.White
        Me.PalGraphAllTrials_EfficientFrontier.ChartInExcelEnabled = False
        Me.PalGraphAllTrials_EfficientFrontier.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGraphAllTrials_EfficientFrontier.Graph = Nothing
        Me.PalGraphAllTrials_EfficientFrontier.HelpFilePath = ""
        Me.PalGraphAllTrials_EfficientFrontier.InfoPanelEnabled = True
        Me.PalGraphAllTrials_EfficientFrontier.InfoPanelRememberView = True
        Me.PalGraphAllTrials_EfficientFrontier.Location = New System.Drawing.Point(372, 3)
        Me.PalGraphAllTrials_EfficientFrontier.Name = "PalGraphAllTrials_EfficientFrontier"
        Me.PalGraphAllTrials_EfficientFrontier.Redraw = True
        Me.PalGraphAllTrials_EfficientFrontier.RightClickEnabled = True
        Me.PalGraphAllTrials_EfficientFrontier.Size = New System.Drawing.Size(364, 334)
        Me.PalGraphAllTrials_EfficientFrontier.TabIndex = 8
        '
        'DXTabPageSummary
        '
        Me.DXTabPageSummary.Controls.Add(Me.TableLayoutPanel2)
        Me.DXTabPageSummary.Name = "DXTabPageSummary"
        Me.DXTabPageSummary.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageSummary.Size = New System.Drawing.Size(749, 350)
        Me.DXTabPageSummary.Text = "Summary"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 4
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 329.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 118.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.PalTLPLabelAdjustableCellValues, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.DXGridSummary, 0, 1)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(5, 5)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 3
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 55.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 45.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(739, 340)
        Me.TableLayoutPanel2.TabIndex = 10
        '
        'PalTLPLabelAdjustableCellValues
        '
        Me.PalTLPLabelAdjustableCellValues.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelAdjustableCellValues.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelAdjustableCellValues.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelAdjustableCellValues.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelAdjustableCellValues.Name = "PalTLPLabelAdjustableCellValues"
        Me.PalTLPLabelAdjustableCellValues.Size = New System.Drawing.Size(105, 13)
        Me.PalTLPLabelAdjustableCellValues.TabIndex = 11
        Me.PalTLPLabelAdjustableCellValues.Text = "Adjustable Cell Values"
        '
        'DXGridSummary
        '
        Me.TableLayoutPanel2.SetColumnSpan(Me.DXGridSummary, 4)
        Me.DXGridSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridSummary.Location = New System.Drawing.Point(3, 25)
        Me.DXGridSummary.MainView = Me.DXGridViewSummary
        Me.DXGridSummary.Name = "DXGridSummary"
        Me.DXGridSummary.Size = New System.Drawing.Size(733, 168)
        Me.DXGridSummary.TabIndex = 12
        Me.DXGridSummary.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewSummary})
        '
        'DXGridViewSummary
        '
        Me.DXGridViewSummary.GridControl = Me.DXGridSummary
        Me.DXGridViewSummary.Name = "DXGridViewSummary"
        '
        'DXTabPageLog
        '
        Me.DXTabPageLog.Controls.Add(Me.TableLayoutPanel3)
        Me.DXTabPageLog.Name = "DXTabPageLog"
        Me.DXTabPageLog.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageLog.Size = New System.Drawing.Size(749, 350)
        Me.DXTabPageLog.Text = "Log"
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 2
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.41389!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 89.58611!))
        Me.TableLayoutPanel3.Controls.Add(Me.DXGridLog, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.PalTLPLabelLogTrials, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.PalEnumComboLogTrials, 1, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(5, 5)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 2
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 7.428571!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 92.57143!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(739, 340)
        Me.TableLayoutPanel3.TabIndex = 19
        '
        'DXGridLog
        '
        Me.TableLayoutPanel3.SetColumnSpan(Me.DXGridLog, 2)
        Me.DXGridLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridLog.Location = New System.Drawing.Point(3, 28)
        Me.DXGridLog.MainView = Me.DXGridViewLog
        Me.DXGridLog.Name = "DXGridLog"
        Me.DXGridLog.Size = New System.Drawing.Size(733, 309)
        Me.DXGridLog.TabIndex = 23
        Me.DXGridLog.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewLog})
        '
        'DXGridViewLog
        '
        Me.DXGridViewLog.GridControl = Me.DXGridLog
        Me.DXGridViewLog.Name = "DXGridViewLog"
        '
        'PalTLPLabelLogTrials
        '
        Me.PalTLPLabelLogTrials.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelLogTrials.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelLogTrials.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelLogTrials.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelLogTrials.Name = "PalTLPLabelLogTrials"
        Me.PalTLPLabelLogTrials.Size = New System.Drawing.Size(26, 13)
        Me.PalTLPLabelLogTrials.TabIndex = 20
        Me.PalTLPLabelLogTrials.Text = "Show"
        '
        'PalEnumComboLogTrials
        '
        Me.PalEnumComboLogTrials.Location = New System.Drawing.Point(79, 3)
        Me.PalEnumComboLogTrials.Name = "PalEnumComboLogTrials"
        Me.PalEnumComboLogTrials.Properties.AutoComplete = False
        Me.PalEnumComboLogTrials.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboLogTrials.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalEnumComboLogTrials.SelectedEnum = Integer.MinValue
        Me.PalEnumComboLogTrials.Size = New System.Drawing.Size(180, 20)
        Me.PalEnumComboLogTrials.TabIndex = 21
        '
        'DXTabPagePopulation
        '
        Me.DXTabPagePopulation.Controls.Add(Me.DXGridPopulation)
        Me.DXTabPagePopulation.Name = "DXTabPagePopulation"
        Me.DXTabPagePopulation.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPagePopulation.Size = New System.Drawing.Size(749, 350)
        Me.DXTabPagePopulation.Text = "Population"
        '
        'DXGridPopulation
        '
        Me.DXGridPopulation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridPopulation.Location = New System.Drawing.Point(5, 5)
        Me.DXGridPopulation.MainView = Me.DXGridViewPopulation
        Me.DXGridPopulation.Name = "DXGridPopulation"
        Me.DXGridPopulation.Size = New System.Drawing.Size(739, 340)
        Me.DXGridPopulation.TabIndex = 30
        Me.DXGridPopulation.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewPopulation})
        '
        'DXGridViewPopulation
        '
        Me.DXGridViewPopulation.GridControl = Me.DXGridPopulation
        Me.DXGridViewPopulation.Name = "DXGridViewPopulation"
        '
        'DXTabPageDiversity
        '
        Me.DXTabPageDiversity.Controls.Add(Me.TableLayoutPanel4)
        Me.DXTabPageDiversity.Name = "DXTabPageDiversity"
        Me.DXTabPageDiversity.Size = New System.Drawing.Size(749, 350)
        Me.DXTabPageDiversity.Text = "Diversity"
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.ColumnCount = 1
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.PalTLPLabelDiversityLegend, 0, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.populationcolorgraph, 0, 0)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 2
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(749, 350)
        Me.TableLayoutPanel4.TabIndex = 37
        '
        'PalTLPLabelDiversityLegend
        '
        Me.PalTLPLabelDiversityLegend.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelDiversityLegend.Location = New System.Drawing.Point(3, 334)
        Me.PalTLPLabelDiversityLegend.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelDiversityLegend.Name = "PalTLPLabelDiversityLegend"
        Me.PalTLPLabelDiversityLegend.Size = New System.Drawing.Size(153, 13)
        Me.PalTLPLabelDiversityLegend.TabIndex = 39
        Me.PalTLPLabelDiversityLegend.Text = "Cells (Across) vs. Solutions (Up)"
        '
        'populationcolorgraph
        '
        Me.populationcolorgraph.BackColor = System.Drawing.Color.Transparent
        Me.populationcolorgraph.Dock = System.Windows.Forms.DockStyle.Fill
        Me.populationcolorgraph.Location = New System.Drawing.Point(3, 3)
        Me.populationcolorgraph.Name = "populationcolorgraph"
        Me.populationcolorgraph.Size = New System.Drawing.Size(743, 322)
        Me.populationcolorgraph.TabIndex = 38
        Me.populationcolorgraph.TabStop = False
        '
        'DXTabPageConstraintSolver
        '
        Me.DXTabPageConstraintSolver.Controls.Add(Me.TableLayoutPanelConstraintSolver)
        Me.DXTabPageConstraintSolver.Name = "DXTabPageConstraintSolver"
        Me.DXTabPageConstraintSolver.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageConstraintSolver.Size = New System.Drawing.Size(749, 350)
        Me.DXTabPageConstraintSolver.Text = "Constraint Solver"
        '
        'TableLayoutPanelConstraintSolver
        '
        Me.TableLayoutPanelConstraintSolver.ColumnCount = 1
        Me.TableLayoutPanelConstraintSolver.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelConstraintSolver.Controls.Add(Me.PalTLPLabelHardConstraints, 0, 0)
        Me.TableLayoutPanelConstraintSolver.Controls.Add(Me.DXGridControlConstraintSolver, 0, 1)
        Me.TableLayoutPanelConstraintSolver.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelConstraintSolver.Location = New System.Drawing.Point(5, 5)
        Me.TableLayoutPanelConstraintSolver.Name = "TableLayoutPanelConstraintSolver"
        Me.TableLayoutPanelConstraintSolver.RowCount = 2
        Me.TableLayoutPanelConstraintSolver.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelConstraintSolver.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 55.0!))
        Me.TableLayoutPanelConstraintSolver.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelConstraintSolver.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelConstraintSolver.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelConstraintSolver.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelConstraintSolver.Size = New System.Drawing.Size(739, 340)
        Me.TableLayoutPanelConstraintSolver.TabIndex = 41
        '
        'PalTLPLabelHardConstraints
        '
        Me.PalTLPLabelHardConstraints.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelHardConstraints.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelHardConstraints.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelHardConstraints.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelHardConstraints.Name = "PalTLPLabelHardConstraints"
        Me.PalTLPLabelHardConstraints.Size = New System.Drawing.Size(81, 13)
        Me.PalTLPLabelHardConstraints.TabIndex = 42
        Me.PalTLPLabelHardConstraints.Text = "Hard Constraints"
        '
        'DXGridControlConstraintSolver
        '
        Me.DXGridControlConstraintSolver.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridControlConstraintSolver.Location = New System.Drawing.Point(3, 25)
        Me.DXGridControlConstraintSolver.MainView = Me.DXGridViewConstraintSolver
        Me.DXGridControlConstraintSolver.Name = "DXGridControlConstraintSolver"
        Me.DXGridControlConstraintSolver.Size = New System.Drawing.Size(733, 312)
        Me.DXGridControlConstraintSolver.TabIndex = 43
        Me.DXGridControlConstraintSolver.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewConstraintSolver})
        '
        'DXGridViewConstraintSolver
        '
        Me.DXGridViewConstraintSolver.GridControl = Me.DXGridControlConstraintSolver
        Me.DXGridViewConstraintSolver.Name = "DXGridViewConstraintSolver"
        '
        'DXTabPageStoppingOptions
        '
        Me.DXTabPageStoppingOptions.Controls.Add(Me.PalGroupStoppingOptions)
        Me.DXTabPageStoppingOptions.Name = "DXTabPageStoppingOptions"
        Me.DXTabPageStoppingOptions.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageStoppingOptions.Size = New System.Drawing.Size(749, 350)
        Me.DXTabPageStoppingOptions.Text = "Stopping Options"
        '
        'PalGroupStoppingOptions
        '
        Me.PalGroupStoppingOptions.Controls.Add(Me.TableLayoutPanelStoppingOptions)
        Me.PalGroupStoppingOptions.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupStoppingOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupStoppingOptions.Location = New System.Drawing.Point(5, 5)
        Me.PalGroupStoppingOptions.Name = "PalGroupStoppingOptions"
        Me.PalGroupStoppingOptions.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupStoppingOptions.Size = New System.Drawing.Size(739, 340)
        Me.PalGroupStoppingOptions.TabIndex = 50
        Me.PalGroupStoppingOptions.Text = "Optimization Completed"
        '
        'TableLayoutPanelStoppingOptions
        '
        Me.TableLayoutPanelStoppingOptions.ColumnCount = 4
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 3.834808!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.41298!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 55.68446!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 398.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.Controls.Add(Me.PalTLPCheckEditConstraintSolverSeed, 1, 10)
        Me.TableLayoutPanelStoppingOptions.Controls.Add(Me.PalTLPLabelOptimizationCompletedLegend, 0, 0)
        Me.TableLayoutPanelStoppingOptions.Controls.Add(Me.PalTLPCheckEditRestoreOriginalAdjustableCellValues, 1, 2)
        Me.TableLayoutPanelStoppingOptions.Controls.Add(Me.PalTLPLabelRestorOriginalValuesLegend, 1, 3)
        Me.TableLayoutPanelStoppingOptions.Controls.Add(Me.PalTLPLabelReportsToGenerate, 0, 4)
        Me.TableLayoutPanelStoppingOptions.Controls.Add(Me.PalEnumReportsGenerateIn, 2, 4)
        Me.TableLayoutPanelStoppingOptions.Controls.Add(Me.PalTLPCheckEditOptimizationSummary, 1, 5)
        Me.TableLayoutPanelStoppingOptions.Controls.Add(Me.PalTLPCheckEditLogAllTrials, 1, 6)
        Me.TableLayoutPanelStoppingOptions.Controls.Add(Me.PalTLPCheckEditLogProgressSteps, 1, 7)
        Me.TableLayoutPanelStoppingOptions.Controls.Add(Me.PalTLPLabelRandomNumberConstraintSolver, 0, 9)
        Me.TableLayoutPanelStoppingOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelStoppingOptions.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanelStoppingOptions.Name = "TableLayoutPanelStoppingOptions"
        Me.TableLayoutPanelStoppingOptions.RowCount = 11
        Me.TableLayoutPanelStoppingOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelStoppingOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 8.0!))
        Me.TableLayoutPanelStoppingOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelStoppingOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelStoppingOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelStoppingOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelStoppingOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelStoppingOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelStoppingOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelStoppingOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelStoppingOptions.Size = New System.Drawing.Size(721, 305)
        Me.TableLayoutPanelStoppingOptions.TabIndex = 51
        '
        'PalTLPCheckEditConstraintSolverSeed
        '
        Me.TableLayoutPanelStoppingOptions.SetColumnSpan(Me.PalTLPCheckEditConstraintSolverSeed, 3)
        Me.PalTLPCheckEditConstraintSolverSeed.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckEditConstraintSolverSeed.Location = New System.Drawing.Point(15, 210)
        Me.PalTLPCheckEditConstraintSolverSeed.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckEditConstraintSolverSeed.Name = "PalTLPCheckEditConstraintSolverSeed"
        Me.PalTLPCheckEditConstraintSolverSeed.Properties.Caption = "Set Seed to Value Used in the Optimization (Recommended)"
        Me.PalTLPCheckEditConstraintSolverSeed.Size = New System.Drawing.Size(703, 20)
        Me.PalTLPCheckEditConstraintSolverSeed.TabIndex = 62
        '
        'PalTLPLabelOptimizationCompletedLegend
        '
        Me.PalTLPLabelOptimizationCompletedLegend.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.TableLayoutPanelStoppingOptions.SetColumnSpan(Me.PalTLPLabelOptimizationCompletedLegend, 4)
        Me.PalTLPLabelOptimizationCompletedLegend.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPLabelOptimizationCompletedLegend.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelOptimizationCompletedLegend.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelOptimizationCompletedLegend.Name = "PalTLPLabelOptimizationCompletedLegend"
        Me.PalTLPLabelOptimizationCompletedLegend.Size = New System.Drawing.Size(715, 13)
        Me.PalTLPLabelOptimizationCompletedLegend.TabIndex = 52
        Me.PalTLPLabelOptimizationCompletedLegend.Text = "The best solution has been placed in the workbook. All the constraints are met."
        '
        'PalTLPCheckEditRestoreOriginalAdjustableCellValues
        '
        Me.TableLayoutPanelStoppingOptions.SetColumnSpan(Me.PalTLPCheckEditRestoreOriginalAdjustableCellValues, 3)
        Me.PalTLPCheckEditRestoreOriginalAdjustableCellValues.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckEditRestoreOriginalAdjustableCellValues.Location = New System.Drawing.Point(15, 34)
        Me.PalTLPCheckEditRestoreOriginalAdjustableCellValues.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckEditRestoreOriginalAdjustableCellValues.Name = "PalTLPCheckEditRestoreOriginalAdjustableCellValues"
        Me.PalTLPCheckEditRestoreOriginalAdjustableCellValues.Properties.Caption = "Restore Original Adjustable Cell Values"
        Me.PalTLPCheckEditRestoreOriginalAdjustableCellValues.Size = New System.Drawing.Size(703, 20)
        Me.PalTLPCheckEditRestoreOriginalAdjustableCellValues.TabIndex = 53
        '
        'PalTLPLabelRestorOriginalValuesLegend
        '
        Me.PalTLPLabelRestorOriginalValuesLegend.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.TableLayoutPanelStoppingOptions.SetColumnSpan(Me.PalTLPLabelRestorOriginalValuesLegend, 3)
        Me.PalTLPLabelRestorOriginalValuesLegend.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelRestorOriginalValuesLegend.Location = New System.Drawing.Point(32, 63)
        Me.PalTLPLabelRestorOriginalValuesLegend.Margin = New System.Windows.Forms.Padding(20, 6, 3, 3)
        Me.PalTLPLabelRestorOriginalValuesLegend.Name = "PalTLPLabelRestorOriginalValuesLegend"
        Me.PalTLPLabelRestorOriginalValuesLegend.Size = New System.Drawing.Size(391, 13)
        Me.PalTLPLabelRestorOriginalValuesLegend.TabIndex = 54
        Me.PalTLPLabelRestorOriginalValuesLegend.Text = "(they can also be restored later by selecting Reset from the RISKOptimizer menu)"
        '
        'PalTLPLabelReportsToGenerate
        '
        Me.PalTLPLabelReportsToGenerate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelReportsToGenerate.Location = New System.Drawing.Point(3, 85)
        Me.PalTLPLabelReportsToGenerate.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelReportsToGenerate.Name = "PalTLPLabelReportsToGenerate"
        Me.PalTLPLabelReportsToGenerate.Size = New System.Drawing.Size(110, 13)
        Me.PalTLPLabelReportsToGenerate.TabIndex = 55
        Me.PalTLPLabelReportsToGenerate.Text = "Reports to Generate in"
        '
        'PalEnumReportsGenerateIn
        '
        Me.PalEnumReportsGenerateIn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalEnumReportsGenerateIn.Location = New System.Drawing.Point(145, 82)
        Me.PalEnumReportsGenerateIn.Name = "PalEnumReportsGenerateIn"
        Me.PalEnumReportsGenerateIn.Properties.AutoComplete = False
        Me.PalEnumReportsGenerateIn.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumReportsGenerateIn.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalEnumReportsGenerateIn.SelectedEnum = Integer.MinValue
        Me.PalEnumReportsGenerateIn.Size = New System.Drawing.Size(173, 20)
        Me.PalEnumReportsGenerateIn.TabIndex = 56
        '
        'PalTLPCheckEditOptimizationSummary
        '
        Me.TableLayoutPanelStoppingOptions.SetColumnSpan(Me.PalTLPCheckEditOptimizationSummary, 2)
        Me.PalTLPCheckEditOptimizationSummary.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckEditOptimizationSummary.Location = New System.Drawing.Point(15, 109)
        Me.PalTLPCheckEditOptimizationSummary.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckEditOptimizationSummary.Name = "PalTLPCheckEditOptimizationSummary"
        Me.PalTLPCheckEditOptimizationSummary.Properties.Caption = "Optimization Summary"
        Me.PalTLPCheckEditOptimizationSummary.Size = New System.Drawing.Size(303, 20)
        Me.PalTLPCheckEditOptimizationSummary.TabIndex = 58
        '
        'PalTLPCheckEditLogAllTrials
        '
        Me.TableLayoutPanelStoppingOptions.SetColumnSpan(Me.PalTLPCheckEditLogAllTrials, 2)
        Me.PalTLPCheckEditLogAllTrials.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckEditLogAllTrials.Location = New System.Drawing.Point(15, 136)
        Me.PalTLPCheckEditLogAllTrials.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckEditLogAllTrials.Name = "PalTLPCheckEditLogAllTrials"
        Me.PalTLPCheckEditLogAllTrials.Properties.Caption = "Log of All Trials"
        Me.PalTLPCheckEditLogAllTrials.Size = New System.Drawing.Size(303, 20)
        Me.PalTLPCheckEditLogAllTrials.TabIndex = 59
        '
        'PalTLPCheckEditLogProgressSteps
        '
        Me.TableLayoutPanelStoppingOptions.SetColumnSpan(Me.PalTLPCheckEditLogProgressSteps, 2)
        Me.PalTLPCheckEditLogProgressSteps.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckEditLogProgressSteps.Location = New System.Drawing.Point(15, 163)
        Me.PalTLPCheckEditLogProgressSteps.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckEditLogProgressSteps.Name = "PalTLPCheckEditLogProgressSteps"
        Me.PalTLPCheckEditLogProgressSteps.Properties.Caption = "Log of Progress Steps"
        Me.PalTLPCheckEditLogProgressSteps.Size = New System.Drawing.Size(303, 20)
        Me.PalTLPCheckEditLogProgressSteps.TabIndex = 60
        '
        'PalTLPLabelRandomNumberConstraintSolver
        '
        Me.PalTLPLabelRandomNumberConstraintSolver.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelRandomNumberConstraintSolver.Location = New System.Drawing.Point(3, 192)
        Me.PalTLPLabelRandomNumberConstraintSolver.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelRandomNumberConstraintSolver.Name = "PalTLPLabelRandomNumberConstraintSolver"
        Me.PalTLPLabelRandomNumberConstraintSolver.Size = New System.Drawing.Size(252, 13)
        Me.PalTLPLabelRandomNumberConstraintSolver.TabIndex = 61
        Me.PalTLPLabelRandomNumberConstraintSolver.Text = "Random Number Generator Seed (Constraint Solver)"
        '
        'PalTLPLabelOptimizationStatus
        '
        Me.PalTLPLabelOptimizationStatus.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelOptimizationStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPLabelOptimizationStatus.Location = New System.Drawing.Point(3, 387)
        Me.PalTLPLabelOptimizationStatus.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelOptimizationStatus.Name = "PalTLPLabelOptimizationStatus"
        Me.PalTLPLabelOptimizationStatus.Size = New System.Drawing.Size(751, 13)
        Me.PalTLPLabelOptimizationStatus.TabIndex = 63
        Me.PalTLPLabelOptimizationStatus.Text = "Status of the optimization"
        '
        'PanelControl1
        '
        Me.PanelControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl1.Controls.Add(Me.DXButtonOK)
        Me.PanelControl1.Controls.Add(Me.DXButtonHideWatcher)
        Me.PanelControl1.Controls.Add(Me.PanelControl2)
        Me.PanelControl1.Controls.Add(Me.DXButtonHelp)
        Me.PanelControl1.Controls.Add(Me.DXCheckButtonStart)
        Me.PanelControl1.Controls.Add(Me.DXPanelSeparatorStartPause)
        Me.PanelControl1.Controls.Add(Me.DXCheckButtonPause)
        Me.PanelControl1.Controls.Add(Me.DXPanelSeparatorPauseStop)
        Me.PanelControl1.Controls.Add(Me.DXCheckButtonStop)
        Me.PanelControl1.Location = New System.Drawing.Point(5, 411)
        Me.PanelControl1.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(757, 24)
        Me.PanelControl1.TabIndex = 64
        '
        'DXButtonOK
        '
        Me.DXButtonOK.AutoSize = True
        Me.DXButtonOK.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXButtonOK.Location = New System.Drawing.Point(637, 0)
        Me.DXButtonOK.MinimumSize = New System.Drawing.Size(40, 0)
        Me.DXButtonOK.Name = "DXButtonOK"
        Me.DXButtonOK.Size = New System.Drawing.Size(40, 24)
        Me.DXButtonOK.TabIndex = 67
        Me.DXButtonOK.Text = "OK"
        '
        'DXButtonHideWatcher
        '
        Me.DXButtonHideWatcher.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXButtonHideWatcher.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.DXButtonHideWatcher.Location = New System.Drawing.Point(28, 0)
        Me.DXButtonHideWatcher.Name = "DXButtonHideWatcher"
        Me.DXButtonHideWatcher.Size = New System.Drawing.Size(24, 24)
        Me.DXButtonHideWatcher.TabIndex = 66
        '
        'PanelControl2
        '
        Me.PanelControl2.AutoSize = True
        Me.PanelControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl2.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelControl2.Location = New System.Drawing.Point(24, 0)
        Me.PanelControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PanelControl2.MinimumSize = New System.Drawing.Size(4, 0)
        Me.PanelControl2.Name = "PanelControl2"
        Me.PanelControl2.Size = New System.Drawing.Size(4, 24)
        Me.PanelControl2.TabIndex = 68
        '
        'DXButtonHelp
        '
        Me.DXButtonHelp.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXButtonHelp.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.DXButtonHelp.Location = New System.Drawing.Point(0, 0)
        Me.DXButtonHelp.Name = "DXButtonHelp"
        Me.DXButtonHelp.Size = New System.Drawing.Size(24, 24)
        Me.DXButtonHelp.TabIndex = 65
        '
        'DXCheckButtonStart
        '
        Me.DXCheckButtonStart.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXCheckButtonStart.Location = New System.Drawing.Point(677, 0)
        Me.DXCheckButtonStart.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.DXCheckButtonStart.Name = "DXCheckButtonStart"
        Me.DXCheckButtonStart.Size = New System.Drawing.Size(24, 24)
        Me.DXCheckButtonStart.TabIndex = 71
        '
        'DXPanelSeparatorStartPause
        '
        Me.DXPanelSeparatorStartPause.AutoSize = True
        Me.DXPanelSeparatorStartPause.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparatorStartPause.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXPanelSeparatorStartPause.Location = New System.Drawing.Point(701, 0)
        Me.DXPanelSeparatorStartPause.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparatorStartPause.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelSeparatorStartPause.Name = "DXPanelSeparatorStartPause"
        Me.DXPanelSeparatorStartPause.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparatorStartPause.TabIndex = 69
        '
        'DXCheckButtonPause
        '
        Me.DXCheckButtonPause.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXCheckButtonPause.Location = New System.Drawing.Point(705, 0)
        Me.DXCheckButtonPause.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.DXCheckButtonPause.Name = "DXCheckButtonPause"
        Me.DXCheckButtonPause.Size = New System.Drawing.Size(24, 24)
        Me.DXCheckButtonPause.TabIndex = 72
        '
        'DXPanelSeparatorPauseStop
        '
        Me.DXPanelSeparatorPauseStop.AutoSize = True
        Me.DXPanelSeparatorPauseStop.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparatorPauseStop.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXPanelSeparatorPauseStop.Location = New System.Drawing.Point(729, 0)
        Me.DXPanelSeparatorPauseStop.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparatorPauseStop.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelSeparatorPauseStop.Name = "DXPanelSeparatorPauseStop"
        Me.DXPanelSeparatorPauseStop.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparatorPauseStop.TabIndex = 70
        '
        'DXCheckButtonStop
        '
        Me.DXCheckButtonStop.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXCheckButtonStop.Location = New System.Drawing.Point(733, 0)
        Me.DXCheckButtonStop.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.DXCheckButtonStop.Name = "DXCheckButtonStop"
        Me.DXCheckButtonStop.Size = New System.Drawing.Size(24, 24)
        Me.DXCheckButtonStop.TabIndex = 73
        '
        'UpdateTimer
        '
        Me.UpdateTimer.Enabled = True
        Me.UpdateTimer.Interval = 500
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DXPanelMain.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanelMain)
        Me.DXPanelMain.Location = New System.Drawing.Point(5, 5)
        Me.DXPanelMain.Name = "DXPanelMain"
        Me.DXPanelMain.Size = New System.Drawing.Size(757, 403)
        Me.DXPanelMain.TabIndex = 2
        '
        'TimerForColorGraph
        '
        Me.TimerForColorGraph.Enabled = True
        Me.TimerForColorGraph.Interval = 1
        '
        'OptWatcherWindow
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(767, 439)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MinimumSize = New System.Drawing.Size(769, 471)
        Me.Name = "OptWatcherWindow"
        Me.Text = "RISKOptimizer Watcher"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TableLayoutPanelMain.ResumeLayout(False)
        Me.TableLayoutPanelMain.PerformLayout()
        CType(Me.DXTabControlWatcher, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabControlWatcher.ResumeLayout(False)
        Me.DXTabPageProgress.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.DXTabPageSummary.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        CType(Me.DXGridSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewSummary, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabPageLog.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.DXGridLog, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewLog, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumComboLogTrials.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabPagePopulation.ResumeLayout(False)
        CType(Me.DXGridPopulation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewPopulation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabPageDiversity.ResumeLayout(False)
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        CType(Me.populationcolorgraph, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabPageConstraintSolver.ResumeLayout(False)
        Me.TableLayoutPanelConstraintSolver.ResumeLayout(False)
        Me.TableLayoutPanelConstraintSolver.PerformLayout()
        CType(Me.DXGridControlConstraintSolver, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewConstraintSolver, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabPageStoppingOptions.ResumeLayout(False)
        CType(Me.PalGroupStoppingOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupStoppingOptions.ResumeLayout(False)
        Me.TableLayoutPanelStoppingOptions.ResumeLayout(False)
        Me.TableLayoutPanelStoppingOptions.PerformLayout()
        CType(Me.PalTLPCheckEditConstraintSolverSeed.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckEditRestoreOriginalAdjustableCellValues.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumReportsGenerateIn.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckEditOptimizationSummary.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckEditLogAllTrials.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckEditLogProgressSteps.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparatorStartPause, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparatorPauseStop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
