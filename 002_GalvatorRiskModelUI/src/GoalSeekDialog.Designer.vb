<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class GoalSeekDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PalTabMain = New Galvator.DT.CoreUI.PalTabControl()
        Me.DXTabPageBasicSetup = New DevExpress.XtraTab.XtraTabPage()
        Me.TLPanelBasicSetup = New System.Windows.Forms.TableLayoutPanel()
        Me.DXGroupChangingValue = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelChangingValue = New System.Windows.Forms.TableLayoutPanel()
        Me.DXLabelChangingCell = New DevExpress.XtraEditors.LabelControl()
        Me.DXLabelVariationMinimum = New DevExpress.XtraEditors.LabelControl()
        Me.DXLabelVariationMaximum = New DevExpress.XtraEditors.LabelControl()
        Me.ExcelTextChangingCell = New Galvator.DT.XLUtil.ExcelTextEdit()
        Me.PalComboVariationMinimum = New Galvator.DT.CoreUI.PalComboEdit()
        Me.PalComboVariationMaximum = New Galvator.DT.CoreUI.PalComboEdit()
        Me.DXGroupGoal = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelGoal = New System.Windows.Forms.TableLayoutPanel()
        Me.ExcelTextGoalCell = New Galvator.DT.XLUtil.ExcelTextEdit()
        Me.DXLabelGoalCell = New DevExpress.XtraEditors.LabelControl()
        Me.DXLabelGoalStatistic = New DevExpress.XtraEditors.LabelControl()
        Me.DXLabelGoalValue = New DevExpress.XtraEditors.LabelControl()
        Me.PalEnumComboGoalStatistic = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.PalTextGoalValue = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalComboGoalStatisticPercentile = New Galvator.DT.CoreUI.PalComboEdit()
        Me.DXTabPageAdvancedOptions = New DevExpress.XtraTab.XtraTabPage()
        Me.TLPanelAdvancedOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.DXGroupSimulation = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelSimulation = New System.Windows.Forms.TableLayoutPanel()
        Me.PalComboMaxNumSimulations = New Galvator.DT.CoreUI.PalComboEdit()
        Me.DXLabelMaxNumSimulations = New DevExpress.XtraEditors.LabelControl()
        Me.DXCheckGenerateSimulationForSolution = New DevExpress.XtraEditors.CheckEdit()
        Me.DXGroupComparisonAccuracy = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelComparisonAccuracy = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTextComparisonAccuracyValue = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalComboComparisonAccuracyPercent = New Galvator.DT.CoreUI.PalComboEdit()
        Me.DXCheckComparisonPercentOfTargetValue = New DevExpress.XtraEditors.CheckEdit()
        Me.DXCheckComparisonActualValue = New DevExpress.XtraEditors.CheckEdit()
        Me.DXButtonSaveExit = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.PalTabMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalTabMain.SuspendLayout()
        Me.DXTabPageBasicSetup.SuspendLayout()
        Me.TLPanelBasicSetup.SuspendLayout()
        CType(Me.DXGroupChangingValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupChangingValue.SuspendLayout()
        Me.TLPanelChangingValue.SuspendLayout()
        CType(Me.PalComboVariationMinimum.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalComboVariationMaximum.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGroupGoal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupGoal.SuspendLayout()
        Me.TLPanelGoal.SuspendLayout()
        CType(Me.PalEnumComboGoalStatistic.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextGoalValue.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalComboGoalStatisticPercentile.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabPageAdvancedOptions.SuspendLayout()
        Me.TLPanelAdvancedOptions.SuspendLayout()
        CType(Me.DXGroupSimulation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupSimulation.SuspendLayout()
        Me.TLPanelSimulation.SuspendLayout()
        CType(Me.PalComboMaxNumSimulations.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckGenerateSimulationForSolution.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGroupComparisonAccuracy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupComparisonAccuracy.SuspendLayout()
        Me.TLPanelComparisonAccuracy.SuspendLayout()
        CType(Me.PalTextComparisonAccuracyValue.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalComboComparisonAccuracyPercent.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckComparisonPercentOfTargetValue.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckComparisonActualValue.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXButtonSaveExit)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 283)
        Me.DXPanelBottom.Size = New System.Drawing.Size(332, 24)
        Me.DXPanelBottom.TabIndex = 44
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXButtonSaveExit, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.PalTabMain)
        Me.DXPanelMain.Size = New System.Drawing.Size(332, 273)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(342, 312)
        '
        'PalTabMain
        '
        Me.PalTabMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PalTabMain.Location = New System.Drawing.Point(0, 0)
        Me.PalTabMain.Name = "PalTabMain"
        Me.PalTabMain.SelectedTabPage = Me.DXTabPageBasicSetup
        Me.PalTabMain.Size = New System.Drawing.Size(332, 272)
        Me.PalTabMain.TabIndex = 3
        Me.PalTabMain.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.DXTabPageBasicSetup, Me.DXTabPageAdvancedOptions})
        '
        'DXTabPageBasicSetup
        '
        Me.DXTabPageBasicSetup.Controls.Add(Me.TLPanelBasicSetup)
        Me.DXTabPageBasicSetup.Name = "DXTabPageBasicSetup"
        Me.DXTabPageBasicSetup.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageBasicSetup.Size = New System.Drawing.Size(326, 244)
        Me.DXTabPageBasicSetup.Text = "&Basic Setup"
        '
        'TLPanelBasicSetup
        '
        Me.TLPanelBasicSetup.AutoSize = True
        Me.TLPanelBasicSetup.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelBasicSetup.ColumnCount = 1
        Me.TLPanelBasicSetup.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelBasicSetup.Controls.Add(Me.DXGroupChangingValue, 0, 1)
        Me.TLPanelBasicSetup.Controls.Add(Me.DXGroupGoal, 0, 0)
        Me.TLPanelBasicSetup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelBasicSetup.Location = New System.Drawing.Point(5, 5)
        Me.TLPanelBasicSetup.Margin = New System.Windows.Forms.Padding(0)
        Me.TLPanelBasicSetup.Name = "TLPanelBasicSetup"
        Me.TLPanelBasicSetup.RowCount = 2
        Me.TLPanelBasicSetup.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelBasicSetup.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelBasicSetup.Size = New System.Drawing.Size(316, 234)
        Me.TLPanelBasicSetup.TabIndex = 5
        '
        'DXGroupChangingValue
        '
        Me.DXGroupChangingValue.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupChangingValue.Appearance.Options.UseBackColor = True
        Me.DXGroupChangingValue.Controls.Add(Me.TLPanelChangingValue)
        Me.DXGroupChangingValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGroupChangingValue.Location = New System.Drawing.Point(0, 128)
        Me.DXGroupChangingValue.Margin = New System.Windows.Forms.Padding(0)
        Me.DXGroupChangingValue.Name = "DXGroupChangingValue"
        Me.DXGroupChangingValue.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupChangingValue.Size = New System.Drawing.Size(316, 106)
        Me.DXGroupChangingValue.TabIndex = 18
        Me.DXGroupChangingValue.Text = "Changing Value"
        '
        'TLPanelChangingValue
        '
        Me.TLPanelChangingValue.AutoSize = True
        Me.TLPanelChangingValue.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelChangingValue.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelChangingValue.ColumnCount = 2
        Me.TLPanelChangingValue.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TLPanelChangingValue.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TLPanelChangingValue.Controls.Add(Me.DXLabelChangingCell, 0, 0)
        Me.TLPanelChangingValue.Controls.Add(Me.DXLabelVariationMinimum, 0, 1)
        Me.TLPanelChangingValue.Controls.Add(Me.DXLabelVariationMaximum, 0, 2)
        Me.TLPanelChangingValue.Controls.Add(Me.ExcelTextChangingCell, 1, 0)
        Me.TLPanelChangingValue.Controls.Add(Me.PalComboVariationMinimum, 1, 1)
        Me.TLPanelChangingValue.Controls.Add(Me.PalComboVariationMaximum, 1, 2)
        Me.TLPanelChangingValue.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelChangingValue.Location = New System.Drawing.Point(9, 25)
        Me.TLPanelChangingValue.Name = "TLPanelChangingValue"
        Me.TLPanelChangingValue.RowCount = 3
        Me.TLPanelChangingValue.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelChangingValue.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelChangingValue.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelChangingValue.Size = New System.Drawing.Size(298, 78)
        Me.TLPanelChangingValue.TabIndex = 19
        '
        'DXLabelChangingCell
        '
        Me.DXLabelChangingCell.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DXLabelChangingCell.Location = New System.Drawing.Point(3, 6)
        Me.DXLabelChangingCell.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelChangingCell.Name = "DXLabelChangingCell"
        Me.DXLabelChangingCell.Size = New System.Drawing.Size(65, 13)
        Me.DXLabelChangingCell.TabIndex = 20
        Me.DXLabelChangingCell.Text = "Changing Cell"
        '
        'DXLabelVariationMinimum
        '
        Me.DXLabelVariationMinimum.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DXLabelVariationMinimum.Location = New System.Drawing.Point(3, 32)
        Me.DXLabelVariationMinimum.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelVariationMinimum.Name = "DXLabelVariationMinimum"
        Me.DXLabelVariationMinimum.Size = New System.Drawing.Size(40, 13)
        Me.DXLabelVariationMinimum.TabIndex = 22
        Me.DXLabelVariationMinimum.Text = "Minimum"
        '
        'DXLabelVariationMaximum
        '
        Me.DXLabelVariationMaximum.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DXLabelVariationMaximum.Location = New System.Drawing.Point(3, 58)
        Me.DXLabelVariationMaximum.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelVariationMaximum.Name = "DXLabelVariationMaximum"
        Me.DXLabelVariationMaximum.Size = New System.Drawing.Size(44, 13)
        Me.DXLabelVariationMaximum.TabIndex = 25
        Me.DXLabelVariationMaximum.Text = "Maximum"
        '
        'ExcelTextChangingCell
        '
        Me.ExcelTextChangingCell.ButtonToolTip = ""
        Me.ExcelTextChangingCell.Dock = System.Windows.Forms.DockStyle.Top
        Me.ExcelTextChangingCell.Location = New System.Drawing.Point(122, 3)
        Me.ExcelTextChangingCell.MinimumSize = New System.Drawing.Size(100, 20)
        Me.ExcelTextChangingCell.Name = "ExcelTextChangingCell"
        Me.ExcelTextChangingCell.Size = New System.Drawing.Size(173, 20)
        Me.ExcelTextChangingCell.TabIndex = 21
        Me.ExcelTextChangingCell.TextEditingAllowed = True
        Me.ExcelTextChangingCell.TextEditToolTip = ""
        '
        'PalComboVariationMinimum
        '
        Me.PalComboVariationMinimum.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalComboVariationMinimum.Location = New System.Drawing.Point(122, 29)
        Me.PalComboVariationMinimum.Name = "PalComboVariationMinimum"
        Me.PalComboVariationMinimum.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboVariationMinimum.Size = New System.Drawing.Size(173, 20)
        Me.PalComboVariationMinimum.TabIndex = 23
        '
        'PalComboVariationMaximum
        '
        Me.PalComboVariationMaximum.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalComboVariationMaximum.Location = New System.Drawing.Point(122, 55)
        Me.PalComboVariationMaximum.Name = "PalComboVariationMaximum"
        Me.PalComboVariationMaximum.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboVariationMaximum.Size = New System.Drawing.Size(173, 20)
        Me.PalComboVariationMaximum.TabIndex = 26
        '
        'DXGroupGoal
        '
        Me.DXGroupGoal.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupGoal.Appearance.Options.UseBackColor = True
        Me.DXGroupGoal.AutoSize = True
        Me.DXGroupGoal.Controls.Add(Me.TLPanelGoal)
        Me.DXGroupGoal.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXGroupGoal.Location = New System.Drawing.Point(0, 8)
        Me.DXGroupGoal.Margin = New System.Windows.Forms.Padding(0, 8, 0, 10)
        Me.DXGroupGoal.Name = "DXGroupGoal"
        Me.DXGroupGoal.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupGoal.Size = New System.Drawing.Size(316, 110)
        Me.DXGroupGoal.TabIndex = 6
        Me.DXGroupGoal.Text = "Goal"
        '
        'TLPanelGoal
        '
        Me.TLPanelGoal.AutoSize = True
        Me.TLPanelGoal.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelGoal.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelGoal.ColumnCount = 3
        Me.TLPanelGoal.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TLPanelGoal.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TLPanelGoal.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TLPanelGoal.Controls.Add(Me.ExcelTextGoalCell, 1, 0)
        Me.TLPanelGoal.Controls.Add(Me.DXLabelGoalCell, 0, 0)
        Me.TLPanelGoal.Controls.Add(Me.DXLabelGoalStatistic, 0, 1)
        Me.TLPanelGoal.Controls.Add(Me.DXLabelGoalValue, 0, 2)
        Me.TLPanelGoal.Controls.Add(Me.PalEnumComboGoalStatistic, 1, 1)
        Me.TLPanelGoal.Controls.Add(Me.PalTextGoalValue, 1, 2)
        Me.TLPanelGoal.Controls.Add(Me.PalComboGoalStatisticPercentile, 2, 1)
        Me.TLPanelGoal.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelGoal.Location = New System.Drawing.Point(9, 25)
        Me.TLPanelGoal.Name = "TLPanelGoal"
        Me.TLPanelGoal.RowCount = 3
        Me.TLPanelGoal.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelGoal.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelGoal.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelGoal.Size = New System.Drawing.Size(298, 78)
        Me.TLPanelGoal.TabIndex = 7
        '
        'ExcelTextGoalCell
        '
        Me.ExcelTextGoalCell.ButtonToolTip = ""
        Me.TLPanelGoal.SetColumnSpan(Me.ExcelTextGoalCell, 2)
        Me.ExcelTextGoalCell.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExcelTextGoalCell.Location = New System.Drawing.Point(122, 3)
        Me.ExcelTextGoalCell.MinimumSize = New System.Drawing.Size(100, 20)
        Me.ExcelTextGoalCell.Name = "ExcelTextGoalCell"
        Me.ExcelTextGoalCell.Size = New System.Drawing.Size(173, 20)
        Me.ExcelTextGoalCell.TabIndex = 9
        Me.ExcelTextGoalCell.TextEditingAllowed = True
        Me.ExcelTextGoalCell.TextEditToolTip = ""
        '
        'DXLabelGoalCell
        '
        Me.DXLabelGoalCell.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DXLabelGoalCell.Location = New System.Drawing.Point(3, 6)
        Me.DXLabelGoalCell.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelGoalCell.Name = "DXLabelGoalCell"
        Me.DXLabelGoalCell.Size = New System.Drawing.Size(41, 13)
        Me.DXLabelGoalCell.TabIndex = 8
        Me.DXLabelGoalCell.Text = "Goal Cell"
        '
        'DXLabelGoalStatistic
        '
        Me.DXLabelGoalStatistic.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DXLabelGoalStatistic.Location = New System.Drawing.Point(3, 32)
        Me.DXLabelGoalStatistic.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelGoalStatistic.Name = "DXLabelGoalStatistic"
        Me.DXLabelGoalStatistic.Size = New System.Drawing.Size(38, 13)
        Me.DXLabelGoalStatistic.TabIndex = 10
        Me.DXLabelGoalStatistic.Text = "Statistic"
        '
        'DXLabelGoalValue
        '
        Me.DXLabelGoalValue.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DXLabelGoalValue.Location = New System.Drawing.Point(3, 58)
        Me.DXLabelGoalValue.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelGoalValue.Name = "DXLabelGoalValue"
        Me.DXLabelGoalValue.Size = New System.Drawing.Size(61, 13)
        Me.DXLabelGoalValue.TabIndex = 15
        Me.DXLabelGoalValue.Text = "Target Value"
        '
        'PalEnumComboGoalStatistic
        '
        Me.PalEnumComboGoalStatistic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalEnumComboGoalStatistic.Location = New System.Drawing.Point(122, 29)
        Me.PalEnumComboGoalStatistic.Name = "PalEnumComboGoalStatistic"
        Me.PalEnumComboGoalStatistic.Properties.AutoComplete = False
        Me.PalEnumComboGoalStatistic.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboGoalStatistic.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalEnumComboGoalStatistic.SelectedEnum = -2147483648
        Me.PalEnumComboGoalStatistic.Size = New System.Drawing.Size(113, 20)
        Me.PalEnumComboGoalStatistic.TabIndex = 11
        '
        'PalTextGoalValue
        '
        Me.TLPanelGoal.SetColumnSpan(Me.PalTextGoalValue, 2)
        Me.PalTextGoalValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextGoalValue.EditValue = "0"
        Me.PalTextGoalValue.Location = New System.Drawing.Point(122, 55)
        Me.PalTextGoalValue.Name = "PalTextGoalValue"
        Me.PalTextGoalValue.Size = New System.Drawing.Size(173, 20)
        Me.PalTextGoalValue.TabIndex = 16
        '
        'PalComboGoalStatisticPercentile
        '
        Me.PalComboGoalStatisticPercentile.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalComboGoalStatisticPercentile.EditValue = "50%"
        Me.PalComboGoalStatisticPercentile.Enabled = False
        Me.PalComboGoalStatisticPercentile.Location = New System.Drawing.Point(241, 29)
        Me.PalComboGoalStatisticPercentile.Name = "PalComboGoalStatisticPercentile"
        Me.PalComboGoalStatisticPercentile.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboGoalStatisticPercentile.Size = New System.Drawing.Size(54, 20)
        Me.PalComboGoalStatisticPercentile.TabIndex = 13
        '
        'DXTabPageAdvancedOptions
        '
        Me.DXTabPageAdvancedOptions.Controls.Add(Me.TLPanelAdvancedOptions)
        Me.DXTabPageAdvancedOptions.Name = "DXTabPageAdvancedOptions"
        Me.DXTabPageAdvancedOptions.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageAdvancedOptions.Size = New System.Drawing.Size(760, 463)
        Me.DXTabPageAdvancedOptions.Text = "A&dvanced Options"
        '
        'TLPanelAdvancedOptions
        '
        Me.TLPanelAdvancedOptions.AutoSize = True
        Me.TLPanelAdvancedOptions.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelAdvancedOptions.ColumnCount = 1
        Me.TLPanelAdvancedOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelAdvancedOptions.Controls.Add(Me.DXGroupSimulation, 0, 1)
        Me.TLPanelAdvancedOptions.Controls.Add(Me.DXGroupComparisonAccuracy, 0, 0)
        Me.TLPanelAdvancedOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelAdvancedOptions.Location = New System.Drawing.Point(5, 5)
        Me.TLPanelAdvancedOptions.Margin = New System.Windows.Forms.Padding(0)
        Me.TLPanelAdvancedOptions.Name = "TLPanelAdvancedOptions"
        Me.TLPanelAdvancedOptions.RowCount = 2
        Me.TLPanelAdvancedOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelAdvancedOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelAdvancedOptions.Size = New System.Drawing.Size(750, 453)
        Me.TLPanelAdvancedOptions.TabIndex = 29
        '
        'DXGroupSimulation
        '
        Me.DXGroupSimulation.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupSimulation.Appearance.Options.UseBackColor = True
        Me.DXGroupSimulation.Controls.Add(Me.TLPanelSimulation)
        Me.DXGroupSimulation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGroupSimulation.Location = New System.Drawing.Point(0, 102)
        Me.DXGroupSimulation.Margin = New System.Windows.Forms.Padding(0)
        Me.DXGroupSimulation.Name = "DXGroupSimulation"
        Me.DXGroupSimulation.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupSimulation.Size = New System.Drawing.Size(750, 351)
        Me.DXGroupSimulation.TabIndex = 38
        Me.DXGroupSimulation.Text = "Simulation"
        '
        'TLPanelSimulation
        '
        Me.TLPanelSimulation.AutoSize = True
        Me.TLPanelSimulation.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelSimulation.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelSimulation.ColumnCount = 2
        Me.TLPanelSimulation.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 65.0!))
        Me.TLPanelSimulation.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        Me.TLPanelSimulation.Controls.Add(Me.PalComboMaxNumSimulations, 1, 0)
        Me.TLPanelSimulation.Controls.Add(Me.DXLabelMaxNumSimulations, 0, 0)
        Me.TLPanelSimulation.Controls.Add(Me.DXCheckGenerateSimulationForSolution, 0, 1)
        Me.TLPanelSimulation.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelSimulation.Location = New System.Drawing.Point(9, 25)
        Me.TLPanelSimulation.Name = "TLPanelSimulation"
        Me.TLPanelSimulation.RowCount = 2
        Me.TLPanelSimulation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelSimulation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelSimulation.Size = New System.Drawing.Size(732, 51)
        Me.TLPanelSimulation.TabIndex = 39
        '
        'PalComboMaxNumSimulations
        '
        Me.PalComboMaxNumSimulations.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalComboMaxNumSimulations.EditValue = "100"
        Me.PalComboMaxNumSimulations.Location = New System.Drawing.Point(478, 3)
        Me.PalComboMaxNumSimulations.Name = "PalComboMaxNumSimulations"
        Me.PalComboMaxNumSimulations.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboMaxNumSimulations.Size = New System.Drawing.Size(251, 20)
        Me.PalComboMaxNumSimulations.TabIndex = 41
        '
        'DXLabelMaxNumSimulations
        '
        Me.DXLabelMaxNumSimulations.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DXLabelMaxNumSimulations.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelMaxNumSimulations.Location = New System.Drawing.Point(3, 6)
        Me.DXLabelMaxNumSimulations.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelMaxNumSimulations.Name = "DXLabelMaxNumSimulations"
        Me.DXLabelMaxNumSimulations.Size = New System.Drawing.Size(129, 13)
        Me.DXLabelMaxNumSimulations.TabIndex = 40
        Me.DXLabelMaxNumSimulations.Text = "Max Number of Simulations"
        '
        'DXCheckGenerateSimulationForSolution
        '
        Me.TLPanelSimulation.SetColumnSpan(Me.DXCheckGenerateSimulationForSolution, 2)
        Me.DXCheckGenerateSimulationForSolution.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXCheckGenerateSimulationForSolution.Location = New System.Drawing.Point(3, 30)
        Me.DXCheckGenerateSimulationForSolution.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.DXCheckGenerateSimulationForSolution.Name = "DXCheckGenerateSimulationForSolution"
        Me.DXCheckGenerateSimulationForSolution.Properties.Caption = "Generate Complete Simulation Results for Solution"
        Me.DXCheckGenerateSimulationForSolution.Size = New System.Drawing.Size(726, 19)
        Me.DXCheckGenerateSimulationForSolution.TabIndex = 43
        '
        'DXGroupComparisonAccuracy
        '
        Me.DXGroupComparisonAccuracy.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupComparisonAccuracy.Appearance.Options.UseBackColor = True
        Me.DXGroupComparisonAccuracy.AutoSize = True
        Me.DXGroupComparisonAccuracy.Controls.Add(Me.TLPanelComparisonAccuracy)
        Me.DXGroupComparisonAccuracy.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXGroupComparisonAccuracy.Location = New System.Drawing.Point(0, 8)
        Me.DXGroupComparisonAccuracy.Margin = New System.Windows.Forms.Padding(0, 8, 0, 10)
        Me.DXGroupComparisonAccuracy.Name = "DXGroupComparisonAccuracy"
        Me.DXGroupComparisonAccuracy.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupComparisonAccuracy.Size = New System.Drawing.Size(750, 84)
        Me.DXGroupComparisonAccuracy.TabIndex = 30
        Me.DXGroupComparisonAccuracy.Text = "Comparison Accuracy"
        '
        'TLPanelComparisonAccuracy
        '
        Me.TLPanelComparisonAccuracy.AutoSize = True
        Me.TLPanelComparisonAccuracy.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelComparisonAccuracy.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelComparisonAccuracy.ColumnCount = 2
        Me.TLPanelComparisonAccuracy.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 65.0!))
        Me.TLPanelComparisonAccuracy.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        Me.TLPanelComparisonAccuracy.Controls.Add(Me.PalTextComparisonAccuracyValue, 1, 1)
        Me.TLPanelComparisonAccuracy.Controls.Add(Me.PalComboComparisonAccuracyPercent, 1, 0)
        Me.TLPanelComparisonAccuracy.Controls.Add(Me.DXCheckComparisonPercentOfTargetValue, 0, 0)
        Me.TLPanelComparisonAccuracy.Controls.Add(Me.DXCheckComparisonActualValue, 0, 1)
        Me.TLPanelComparisonAccuracy.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelComparisonAccuracy.Location = New System.Drawing.Point(9, 25)
        Me.TLPanelComparisonAccuracy.Name = "TLPanelComparisonAccuracy"
        Me.TLPanelComparisonAccuracy.RowCount = 2
        Me.TLPanelComparisonAccuracy.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelComparisonAccuracy.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelComparisonAccuracy.Size = New System.Drawing.Size(732, 52)
        Me.TLPanelComparisonAccuracy.TabIndex = 31
        '
        'PalTextComparisonAccuracyValue
        '
        Me.PalTextComparisonAccuracyValue.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextComparisonAccuracyValue.EditValue = "0.3"
        Me.PalTextComparisonAccuracyValue.Enabled = False
        Me.PalTextComparisonAccuracyValue.Location = New System.Drawing.Point(478, 29)
        Me.PalTextComparisonAccuracyValue.Name = "PalTextComparisonAccuracyValue"
        Me.PalTextComparisonAccuracyValue.Size = New System.Drawing.Size(251, 20)
        Me.PalTextComparisonAccuracyValue.TabIndex = 36
        '
        'PalComboComparisonAccuracyPercent
        '
        Me.PalComboComparisonAccuracyPercent.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalComboComparisonAccuracyPercent.EditValue = "5%"
        Me.PalComboComparisonAccuracyPercent.Location = New System.Drawing.Point(478, 3)
        Me.PalComboComparisonAccuracyPercent.Name = "PalComboComparisonAccuracyPercent"
        Me.PalComboComparisonAccuracyPercent.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboComparisonAccuracyPercent.Size = New System.Drawing.Size(251, 20)
        Me.PalComboComparisonAccuracyPercent.TabIndex = 33
        '
        'DXCheckComparisonPercentOfTargetValue
        '
        Me.DXCheckComparisonPercentOfTargetValue.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXCheckComparisonPercentOfTargetValue.EditValue = True
        Me.DXCheckComparisonPercentOfTargetValue.Location = New System.Drawing.Point(3, 3)
        Me.DXCheckComparisonPercentOfTargetValue.Name = "DXCheckComparisonPercentOfTargetValue"
        Me.DXCheckComparisonPercentOfTargetValue.Properties.Caption = "Percent of Target Value"
        Me.DXCheckComparisonPercentOfTargetValue.Properties.CheckBoxOptions.Style = DevExpress.XtraEditors.Controls.CheckBoxStyle.Radio
        Me.DXCheckComparisonPercentOfTargetValue.Properties.RadioGroupIndex = 0
        Me.DXCheckComparisonPercentOfTargetValue.Size = New System.Drawing.Size(469, 19)
        Me.DXCheckComparisonPercentOfTargetValue.TabIndex = 32
        '
        'DXCheckComparisonActualValue
        '
        Me.DXCheckComparisonActualValue.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXCheckComparisonActualValue.Location = New System.Drawing.Point(3, 29)
        Me.DXCheckComparisonActualValue.Name = "DXCheckComparisonActualValue"
        Me.DXCheckComparisonActualValue.Properties.Caption = "+/- Actual Value"
        Me.DXCheckComparisonActualValue.Properties.CheckBoxOptions.Style = DevExpress.XtraEditors.Controls.CheckBoxStyle.Radio
        Me.DXCheckComparisonActualValue.Properties.RadioGroupIndex = 0
        Me.DXCheckComparisonActualValue.Size = New System.Drawing.Size(469, 19)
        Me.DXCheckComparisonActualValue.TabIndex = 35
        Me.DXCheckComparisonActualValue.TabStop = False
        '
        'DXButtonSaveExit
        '
        Me.DXButtonSaveExit.AutoSize = True
        Me.DXButtonSaveExit.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXButtonSaveExit.Location = New System.Drawing.Point(161, 0)
        Me.DXButtonSaveExit.Name = "DXButtonSaveExit"
        Me.DXButtonSaveExit.Size = New System.Drawing.Size(82, 24)
        Me.DXButtonSaveExit.TabIndex = 46
        Me.DXButtonSaveExit.Text = "Save and &Exit"
        '
        'GoalSeekDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(342, 312)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "GoalSeekDialog"
        Me.Text = "Goal Seek"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.PalTabMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalTabMain.ResumeLayout(False)
        Me.DXTabPageBasicSetup.ResumeLayout(False)
        Me.DXTabPageBasicSetup.PerformLayout()
        Me.TLPanelBasicSetup.ResumeLayout(False)
        Me.TLPanelBasicSetup.PerformLayout()
        CType(Me.DXGroupChangingValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupChangingValue.ResumeLayout(False)
        Me.DXGroupChangingValue.PerformLayout()
        Me.TLPanelChangingValue.ResumeLayout(False)
        Me.TLPanelChangingValue.PerformLayout()
        CType(Me.PalComboVariationMinimum.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalComboVariationMaximum.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGroupGoal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupGoal.ResumeLayout(False)
        Me.DXGroupGoal.PerformLayout()
        Me.TLPanelGoal.ResumeLayout(False)
        Me.TLPanelGoal.PerformLayout()
        CType(Me.PalEnumComboGoalStatistic.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextGoalValue.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalComboGoalStatisticPercentile.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabPageAdvancedOptions.ResumeLayout(False)
        Me.DXTabPageAdvancedOptions.PerformLayout()
        Me.TLPanelAdvancedOptions.ResumeLayout(False)
        Me.TLPanelAdvancedOptions.PerformLayout()
        CType(Me.DXGroupSimulation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupSimulation.ResumeLayout(False)
        Me.DXGroupSimulation.PerformLayout()
        Me.TLPanelSimulation.ResumeLayout(False)
        Me.TLPanelSimulation.PerformLayout()
        CType(Me.PalComboMaxNumSimulations.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckGenerateSimulationForSolution.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGroupComparisonAccuracy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupComparisonAccuracy.ResumeLayout(False)
        Me.DXGroupComparisonAccuracy.PerformLayout()
        Me.TLPanelComparisonAccuracy.ResumeLayout(False)
        CType(Me.PalTextComparisonAccuracyValue.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalComboComparisonAccuracyPercent.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckComparisonPercentOfTargetValue.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckComparisonActualValue.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PalTabMain As Galvator.DT.CoreUI.PalTabControl
    Friend WithEvents DXTabPageBasicSetup As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents DXTabPageAdvancedOptions As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TLPanelBasicSetup As TableLayoutPanel
    Friend WithEvents DXGroupGoal As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelGoal As TableLayoutPanel
    Friend WithEvents ExcelTextGoalCell As Galvator.DT.XLUtil.ExcelTextEdit
    Friend WithEvents DXLabelGoalCell As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelGoalStatistic As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelGoalValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PalEnumComboGoalStatistic As Galvator.DT.CoreUI.PalEnumCombo
    Friend WithEvents PalComboGoalStatisticPercentile As Galvator.DT.CoreUI.PalComboEdit
    Friend WithEvents PalTextGoalValue As Galvator.DT.CoreUI.PalTextEdit
    Friend WithEvents DXGroupComparisonAccuracy As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelComparisonAccuracy As TableLayoutPanel
    Friend WithEvents DXCheckComparisonPercentOfTargetValue As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXCheckComparisonActualValue As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PalTextComparisonAccuracyValue As Galvator.DT.CoreUI.PalTextEdit
    Friend WithEvents PalComboComparisonAccuracyPercent As Galvator.DT.CoreUI.PalComboEdit
    Friend WithEvents TLPanelAdvancedOptions As TableLayoutPanel
    Friend WithEvents DXGroupChangingValue As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelChangingValue As TableLayoutPanel
    Friend WithEvents DXLabelChangingCell As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelVariationMinimum As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelVariationMaximum As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ExcelTextChangingCell As Galvator.DT.XLUtil.ExcelTextEdit
    Friend WithEvents DXGroupSimulation As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelSimulation As TableLayoutPanel
    Friend WithEvents PalComboMaxNumSimulations As Galvator.DT.CoreUI.PalComboEdit
    Friend WithEvents DXLabelMaxNumSimulations As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXCheckGenerateSimulationForSolution As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXButtonSaveExit As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PalComboVariationMinimum As Galvator.DT.CoreUI.PalComboEdit
    Friend WithEvents PalComboVariationMaximum As Galvator.DT.CoreUI.PalComboEdit
End Class
