namespace Galvator.Risk.SRA.Forms
{
	partial class GanttChartOptionsDialog
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
        private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions buttonImageOptions1 = new DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions();
            DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions buttonImageOptions2 = new DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions();
            DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions buttonImageOptions3 = new DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions();
            DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions buttonImageOptions4 = new DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions();
            this.TLPanelMain = new System.Windows.Forms.TableLayoutPanel();
            this.DXGroupCriticalPath = new DevExpress.XtraEditors.GroupControl();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.DXLabelCriticalPathColor = new DevExpress.XtraEditors.LabelControl();
            this.DXLabelCriticalPathPattern = new DevExpress.XtraEditors.LabelControl();
            this.PalColorCriticalPathIterationTasks = new Galvator.DT.CoreUI.PalColorPicker();
            this.PalColorCriticalPathOriginalTasks = new Galvator.DT.CoreUI.PalColorPicker();
            this.DXLabelCriticalPathIterationTasks = new DevExpress.XtraEditors.LabelControl();
            this.DXLabelCriticalPathOriginalTasks = new DevExpress.XtraEditors.LabelControl();
            this.DXFillStyleComboOriginalTasks = new Galvator.DT.CoreUI.PalFillStyleCombo();
            this.DXFillStyleComboIterationTasks = new Galvator.DT.CoreUI.PalFillStyleCombo();
            this.DXGroupStatistics = new DevExpress.XtraEditors.GroupControl();
            this.TLPanelStatistics = new System.Windows.Forms.TableLayoutPanel();
            this.PalComboFinishPTail = new Galvator.DT.CoreUI.PalComboEdit();
            this.DXLabelPTails = new DevExpress.XtraEditors.LabelControl();
            this.PalComboStartPTail = new Galvator.DT.CoreUI.PalComboEdit();
            this.DXLabelMiddlePoint = new DevExpress.XtraEditors.LabelControl();
            this.PalEnumComboMiddlePoint = new Galvator.DT.CoreUI.PalEnumCombo();
            this.DXGroupDisplay = new DevExpress.XtraEditors.GroupControl();
            this.TLPanelDisplay = new System.Windows.Forms.TableLayoutPanel();
            this.DXCheckDisplaySemiTransparentColors = new DevExpress.XtraEditors.CheckEdit();
            this.DXCheckDisplayTaskNames = new DevExpress.XtraEditors.CheckEdit();
            this.DXCheckDisplayCriticalPath = new DevExpress.XtraEditors.CheckEdit();
            this.DXGroupColors = new DevExpress.XtraEditors.GroupControl();
            this.TLPanelColors = new System.Windows.Forms.TableLayoutPanel();
            this.PalColorTaskProbabilisticIteration = new Galvator.DT.CoreUI.PalColorPicker();
            this.PalColorTaskProbabilisticOriginal = new Galvator.DT.CoreUI.PalColorPicker();
            this.PalColorSummaryTaskProbabilisticIteration = new Galvator.DT.CoreUI.PalColorPicker();
            this.PalColorTaskProbabilisticBar = new Galvator.DT.CoreUI.PalColorPicker();
            this.PalColorTaskStandardIteration = new Galvator.DT.CoreUI.PalColorPicker();
            this.PalColorTaskStandardOriginal = new Galvator.DT.CoreUI.PalColorPicker();
            this.PalColorSummaryTaskProbabilisticOriginal = new Galvator.DT.CoreUI.PalColorPicker();
            this.DXLabelProbabilisticBarColor = new DevExpress.XtraEditors.LabelControl();
            this.DXLabelTaskProbabilisticColor = new DevExpress.XtraEditors.LabelControl();
            this.DXLabelSummaryTaskProbabilisticColor = new DevExpress.XtraEditors.LabelControl();
            this.DXLabelModeProbabilistic = new DevExpress.XtraEditors.LabelControl();
            this.DXLabelTaskStandardColor = new DevExpress.XtraEditors.LabelControl();
            this.DXLabelModeStandard = new DevExpress.XtraEditors.LabelControl();
            this.DXLabelSummaryTaskStandardColor = new DevExpress.XtraEditors.LabelControl();
            this.DXLabelModeStandardIteration = new DevExpress.XtraEditors.LabelControl();
            this.DXLabelModeProbabilisticIteration = new DevExpress.XtraEditors.LabelControl();
            this.PalColorTaskProbabilisticMarkers = new Galvator.DT.CoreUI.PalColorPicker();
            this.DXLabelTaskProbabilisticMarkersColor = new DevExpress.XtraEditors.LabelControl();
            this.PalColorTaskProbabilisticTails = new Galvator.DT.CoreUI.PalColorPicker();
            this.DXLabelTaskProbabilisticTailsColor = new DevExpress.XtraEditors.LabelControl();
            this.PalColorTaskBaselineOriginal = new Galvator.DT.CoreUI.PalColorPicker();
            this.DXLabelBaselineStandardColor = new DevExpress.XtraEditors.LabelControl();
            this.PalColorSummaryTaskStandardIteration = new Galvator.DT.CoreUI.PalColorPicker();
            this.DXLabelModeProbabilisticOriginal = new DevExpress.XtraEditors.LabelControl();
            this.DXLabelModeStandardOriginal = new DevExpress.XtraEditors.LabelControl();
            this.PalColorSummaryTaskStandardOriginal = new Galvator.DT.CoreUI.PalColorPicker();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelBottom)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelMain)).BeginInit();
            this.DXPanelMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelRoot)).BeginInit();
            this.DXPanelRoot.SuspendLayout();
            this.TLPanelMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXGroupCriticalPath)).BeginInit();
            this.DXGroupCriticalPath.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorCriticalPathIterationTasks.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorCriticalPathOriginalTasks.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXFillStyleComboOriginalTasks.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXFillStyleComboIterationTasks.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXGroupStatistics)).BeginInit();
            this.DXGroupStatistics.SuspendLayout();
            this.TLPanelStatistics.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PalComboFinishPTail.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalComboStartPTail.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalEnumComboMiddlePoint.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXGroupDisplay)).BeginInit();
            this.DXGroupDisplay.SuspendLayout();
            this.TLPanelDisplay.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXCheckDisplaySemiTransparentColors.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXCheckDisplayTaskNames.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXCheckDisplayCriticalPath.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXGroupColors)).BeginInit();
            this.DXGroupColors.SuspendLayout();
            this.TLPanelColors.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorTaskProbabilisticIteration.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorTaskProbabilisticOriginal.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorSummaryTaskProbabilisticIteration.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorTaskProbabilisticBar.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorTaskStandardIteration.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorTaskStandardOriginal.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorSummaryTaskProbabilisticOriginal.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorTaskProbabilisticMarkers.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorTaskProbabilisticTails.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorTaskBaselineOriginal.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorSummaryTaskStandardIteration.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorSummaryTaskStandardOriginal.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // DXPanelBottom
            // 
            this.DXPanelBottom.Location = new System.Drawing.Point(5, 601);
            this.DXPanelBottom.Size = new System.Drawing.Size(401, 24);
            this.DXPanelBottom.TabIndex = 73;
            // 
            // DXPanelMain
            // 
            this.DXPanelMain.Controls.Add(this.TLPanelMain);
            this.DXPanelMain.Size = new System.Drawing.Size(401, 591);
            // 
            // DXPanelRoot
            // 
            this.DXPanelRoot.Size = new System.Drawing.Size(411, 630);
            // 
            // TLPanelMain
            // 
            this.TLPanelMain.BackColor = System.Drawing.Color.Transparent;
            this.TLPanelMain.ColumnCount = 1;
            this.TLPanelMain.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.TLPanelMain.Controls.Add(this.DXGroupCriticalPath, 0, 1);
            this.TLPanelMain.Controls.Add(this.DXGroupStatistics, 0, 2);
            this.TLPanelMain.Controls.Add(this.DXGroupDisplay, 0, 3);
            this.TLPanelMain.Controls.Add(this.DXGroupColors, 0, 0);
            this.TLPanelMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TLPanelMain.Location = new System.Drawing.Point(0, 0);
            this.TLPanelMain.Margin = new System.Windows.Forms.Padding(0);
            this.TLPanelMain.Name = "TLPanelMain";
            this.TLPanelMain.RowCount = 5;
            this.TLPanelMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPanelMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPanelMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPanelMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPanelMain.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.TLPanelMain.Size = new System.Drawing.Size(401, 591);
            this.TLPanelMain.TabIndex = 3;
            // 
            // DXGroupCriticalPath
            // 
            this.DXGroupCriticalPath.Appearance.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(235)))), ((int)(((byte)(236)))), ((int)(((byte)(239)))));
            this.DXGroupCriticalPath.Appearance.Options.UseBackColor = true;
            this.DXGroupCriticalPath.AutoSize = true;
            this.DXGroupCriticalPath.Controls.Add(this.tableLayoutPanel1);
            this.DXGroupCriticalPath.CustomHeaderButtons.AddRange(new DevExpress.XtraEditors.ButtonPanel.IBaseButton[] {
            new DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("Automatic", true, buttonImageOptions1, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", -1, true, null, true, false, true, null, -1)});
            this.DXGroupCriticalPath.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText;
            this.DXGroupCriticalPath.Dock = System.Windows.Forms.DockStyle.Fill;
            this.DXGroupCriticalPath.Location = new System.Drawing.Point(0, 297);
            this.DXGroupCriticalPath.Margin = new System.Windows.Forms.Padding(0, 0, 0, 10);
            this.DXGroupCriticalPath.Name = "DXGroupCriticalPath";
            this.DXGroupCriticalPath.Padding = new System.Windows.Forms.Padding(7, 5, 7, 5);
            this.DXGroupCriticalPath.Size = new System.Drawing.Size(401, 109);
            this.DXGroupCriticalPath.TabIndex = 44;
            this.DXGroupCriticalPath.Text = "Critical Path";
            this.DXGroupCriticalPath.CustomButtonUnchecked += new DevExpress.XtraBars.Docking2010.BaseButtonEventHandler(this.CustomButtonCheckedChanged);
            this.DXGroupCriticalPath.CustomButtonChecked += new DevExpress.XtraBars.Docking2010.BaseButtonEventHandler(this.CustomButtonCheckedChanged);
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AutoSize = true;
            this.tableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.tableLayoutPanel1.ColumnCount = 3;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 43F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 28.5F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 28.5F));
            this.tableLayoutPanel1.Controls.Add(this.DXLabelCriticalPathColor, 2, 0);
            this.tableLayoutPanel1.Controls.Add(this.DXLabelCriticalPathPattern, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.PalColorCriticalPathIterationTasks, 2, 2);
            this.tableLayoutPanel1.Controls.Add(this.PalColorCriticalPathOriginalTasks, 2, 1);
            this.tableLayoutPanel1.Controls.Add(this.DXLabelCriticalPathIterationTasks, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.DXLabelCriticalPathOriginalTasks, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.DXFillStyleComboOriginalTasks, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.DXFillStyleComboIterationTasks, 1, 2);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(9, 28);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 3;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.Size = new System.Drawing.Size(383, 74);
            this.tableLayoutPanel1.TabIndex = 45;
            // 
            // DXLabelCriticalPathColor
            // 
            this.DXLabelCriticalPathColor.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.DXLabelCriticalPathColor.Appearance.Options.UseFont = true;
            this.DXLabelCriticalPathColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.DXLabelCriticalPathColor.Dock = System.Windows.Forms.DockStyle.Top;
            this.DXLabelCriticalPathColor.Location = new System.Drawing.Point(276, 6);
            this.DXLabelCriticalPathColor.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            this.DXLabelCriticalPathColor.Name = "DXLabelCriticalPathColor";
            this.DXLabelCriticalPathColor.Size = new System.Drawing.Size(29, 13);
            this.DXLabelCriticalPathColor.TabIndex = 47;
            this.DXLabelCriticalPathColor.Text = "Color";
            // 
            // DXLabelCriticalPathPattern
            // 
            this.DXLabelCriticalPathPattern.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.DXLabelCriticalPathPattern.Appearance.Options.UseFont = true;
            this.DXLabelCriticalPathPattern.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.DXLabelCriticalPathPattern.Dock = System.Windows.Forms.DockStyle.Top;
            this.DXLabelCriticalPathPattern.Location = new System.Drawing.Point(167, 6);
            this.DXLabelCriticalPathPattern.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            this.DXLabelCriticalPathPattern.Name = "DXLabelCriticalPathPattern";
            this.DXLabelCriticalPathPattern.Size = new System.Drawing.Size(43, 13);
            this.DXLabelCriticalPathPattern.TabIndex = 46;
            this.DXLabelCriticalPathPattern.Text = "Pattern";
            // 
            // PalColorCriticalPathIterationTasks
            // 
            this.PalColorCriticalPathIterationTasks.DefaultColor = System.Drawing.Color.Black;
            this.PalColorCriticalPathIterationTasks.Dock = System.Windows.Forms.DockStyle.Top;
            this.PalColorCriticalPathIterationTasks.EditValue = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.PalColorCriticalPathIterationTasks.Location = new System.Drawing.Point(276, 51);
            this.PalColorCriticalPathIterationTasks.Name = "PalColorCriticalPathIterationTasks";
            this.PalColorCriticalPathIterationTasks.Properties.AutomaticColor = System.Drawing.Color.Black;
            this.PalColorCriticalPathIterationTasks.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PalColorCriticalPathIterationTasks.SemitransparentDisplay = false;
            this.PalColorCriticalPathIterationTasks.Size = new System.Drawing.Size(104, 20);
            this.PalColorCriticalPathIterationTasks.TabIndex = 56;
            // 
            // PalColorCriticalPathOriginalTasks
            // 
            this.PalColorCriticalPathOriginalTasks.DefaultColor = System.Drawing.Color.Black;
            this.PalColorCriticalPathOriginalTasks.Dock = System.Windows.Forms.DockStyle.Top;
            this.PalColorCriticalPathOriginalTasks.EditValue = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.PalColorCriticalPathOriginalTasks.Location = new System.Drawing.Point(276, 25);
            this.PalColorCriticalPathOriginalTasks.Name = "PalColorCriticalPathOriginalTasks";
            this.PalColorCriticalPathOriginalTasks.Properties.AutomaticColor = System.Drawing.Color.Black;
            this.PalColorCriticalPathOriginalTasks.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PalColorCriticalPathOriginalTasks.SemitransparentDisplay = false;
            this.PalColorCriticalPathOriginalTasks.Size = new System.Drawing.Size(104, 20);
            this.PalColorCriticalPathOriginalTasks.TabIndex = 51;
            // 
            // DXLabelCriticalPathIterationTasks
            // 
            this.DXLabelCriticalPathIterationTasks.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.DXLabelCriticalPathIterationTasks.Dock = System.Windows.Forms.DockStyle.Top;
            this.DXLabelCriticalPathIterationTasks.Location = new System.Drawing.Point(3, 54);
            this.DXLabelCriticalPathIterationTasks.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            this.DXLabelCriticalPathIterationTasks.Name = "DXLabelCriticalPathIterationTasks";
            this.DXLabelCriticalPathIterationTasks.Size = new System.Drawing.Size(72, 13);
            this.DXLabelCriticalPathIterationTasks.TabIndex = 53;
            this.DXLabelCriticalPathIterationTasks.Text = "Iteration Tasks";
            // 
            // DXLabelCriticalPathOriginalTasks
            // 
            this.DXLabelCriticalPathOriginalTasks.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.DXLabelCriticalPathOriginalTasks.Dock = System.Windows.Forms.DockStyle.Top;
            this.DXLabelCriticalPathOriginalTasks.Location = new System.Drawing.Point(3, 28);
            this.DXLabelCriticalPathOriginalTasks.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            this.DXLabelCriticalPathOriginalTasks.Name = "DXLabelCriticalPathOriginalTasks";
            this.DXLabelCriticalPathOriginalTasks.Size = new System.Drawing.Size(66, 13);
            this.DXLabelCriticalPathOriginalTasks.TabIndex = 48;
            this.DXLabelCriticalPathOriginalTasks.Text = "Original Tasks";
            // 
            // DXFillStyleComboOriginalTasks
            // 
            this.DXFillStyleComboOriginalTasks.BackgroundColor = System.Drawing.Color.White;
            this.DXFillStyleComboOriginalTasks.FillColor = System.Drawing.Color.LightGreen;
            this.DXFillStyleComboOriginalTasks.Location = new System.Drawing.Point(167, 25);
            this.DXFillStyleComboOriginalTasks.Name = "DXFillStyleComboOriginalTasks";
            this.DXFillStyleComboOriginalTasks.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.DXFillStyleComboOriginalTasks.SelectedFillPattern = Galvator.DT.CoreUI.FillPattern.SolidFill;
            this.DXFillStyleComboOriginalTasks.Size = new System.Drawing.Size(100, 20);
            this.DXFillStyleComboOriginalTasks.TabIndex = 49;
            // 
            // DXFillStyleComboIterationTasks
            // 
            this.DXFillStyleComboIterationTasks.BackgroundColor = System.Drawing.Color.White;
            this.DXFillStyleComboIterationTasks.FillColor = System.Drawing.Color.LightGreen;
            this.DXFillStyleComboIterationTasks.Location = new System.Drawing.Point(167, 51);
            this.DXFillStyleComboIterationTasks.Name = "DXFillStyleComboIterationTasks";
            this.DXFillStyleComboIterationTasks.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.DXFillStyleComboIterationTasks.SelectedFillPattern = Galvator.DT.CoreUI.FillPattern.SolidFill;
            this.DXFillStyleComboIterationTasks.Size = new System.Drawing.Size(100, 20);
            this.DXFillStyleComboIterationTasks.TabIndex = 54;
            // 
            // DXGroupStatistics
            // 
            this.DXGroupStatistics.Appearance.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(235)))), ((int)(((byte)(236)))), ((int)(((byte)(239)))));
            this.DXGroupStatistics.Appearance.Options.UseBackColor = true;
            this.DXGroupStatistics.AutoSize = true;
            this.DXGroupStatistics.Controls.Add(this.TLPanelStatistics);
            this.DXGroupStatistics.CustomHeaderButtons.AddRange(new DevExpress.XtraEditors.ButtonPanel.IBaseButton[] {
            new DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("Automatic", true, buttonImageOptions2, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", -1, true, null, true, false, true, null, -1)});
            this.DXGroupStatistics.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText;
            this.DXGroupStatistics.Dock = System.Windows.Forms.DockStyle.Fill;
            this.DXGroupStatistics.Location = new System.Drawing.Point(0, 416);
            this.DXGroupStatistics.Margin = new System.Windows.Forms.Padding(0, 0, 0, 10);
            this.DXGroupStatistics.Name = "DXGroupStatistics";
            this.DXGroupStatistics.Padding = new System.Windows.Forms.Padding(7, 5, 7, 5);
            this.DXGroupStatistics.Size = new System.Drawing.Size(401, 87);
            this.DXGroupStatistics.TabIndex = 58;
            this.DXGroupStatistics.Text = "Statistics";
            this.DXGroupStatistics.CustomButtonUnchecked += new DevExpress.XtraBars.Docking2010.BaseButtonEventHandler(this.CustomButtonCheckedChanged);
            this.DXGroupStatistics.CustomButtonChecked += new DevExpress.XtraBars.Docking2010.BaseButtonEventHandler(this.CustomButtonCheckedChanged);
            // 
            // TLPanelStatistics
            // 
            this.TLPanelStatistics.AutoSize = true;
            this.TLPanelStatistics.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.TLPanelStatistics.ColumnCount = 3;
            this.TLPanelStatistics.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 43F));
            this.TLPanelStatistics.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 28.5F));
            this.TLPanelStatistics.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 28.5F));
            this.TLPanelStatistics.Controls.Add(this.PalComboFinishPTail, 2, 1);
            this.TLPanelStatistics.Controls.Add(this.DXLabelPTails, 0, 1);
            this.TLPanelStatistics.Controls.Add(this.PalComboStartPTail, 1, 1);
            this.TLPanelStatistics.Controls.Add(this.DXLabelMiddlePoint, 0, 0);
            this.TLPanelStatistics.Controls.Add(this.PalEnumComboMiddlePoint, 1, 0);
            this.TLPanelStatistics.Dock = System.Windows.Forms.DockStyle.Top;
            this.TLPanelStatistics.Location = new System.Drawing.Point(9, 28);
            this.TLPanelStatistics.Name = "TLPanelStatistics";
            this.TLPanelStatistics.RowCount = 3;
            this.TLPanelStatistics.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPanelStatistics.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPanelStatistics.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPanelStatistics.Size = new System.Drawing.Size(383, 52);
            this.TLPanelStatistics.TabIndex = 59;
            // 
            // PalComboFinishPTail
            // 
            this.PalComboFinishPTail.Dock = System.Windows.Forms.DockStyle.Top;
            this.PalComboFinishPTail.EditValue = "95%";
            this.PalComboFinishPTail.Location = new System.Drawing.Point(276, 29);
            this.PalComboFinishPTail.Name = "PalComboFinishPTail";
            this.PalComboFinishPTail.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PalComboFinishPTail.Size = new System.Drawing.Size(104, 20);
            this.PalComboFinishPTail.TabIndex = 66;
            // 
            // DXLabelPTails
            // 
            this.DXLabelPTails.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.DXLabelPTails.Dock = System.Windows.Forms.DockStyle.Top;
            this.DXLabelPTails.Location = new System.Drawing.Point(3, 32);
            this.DXLabelPTails.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            this.DXLabelPTails.Name = "DXLabelPTails";
            this.DXLabelPTails.Size = new System.Drawing.Size(71, 13);
            this.DXLabelPTails.TabIndex = 63;
            this.DXLabelPTails.Text = "Tail Percentiles";
            // 
            // PalComboStartPTail
            // 
            this.PalComboStartPTail.Dock = System.Windows.Forms.DockStyle.Top;
            this.PalComboStartPTail.EditValue = "5%";
            this.PalComboStartPTail.Location = new System.Drawing.Point(167, 29);
            this.PalComboStartPTail.Name = "PalComboStartPTail";
            this.PalComboStartPTail.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PalComboStartPTail.Size = new System.Drawing.Size(103, 20);
            this.PalComboStartPTail.TabIndex = 64;
            // 
            // DXLabelMiddlePoint
            // 
            this.DXLabelMiddlePoint.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.DXLabelMiddlePoint.Dock = System.Windows.Forms.DockStyle.Top;
            this.DXLabelMiddlePoint.Location = new System.Drawing.Point(3, 6);
            this.DXLabelMiddlePoint.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            this.DXLabelMiddlePoint.Name = "DXLabelMiddlePoint";
            this.DXLabelMiddlePoint.Size = new System.Drawing.Size(93, 13);
            this.DXLabelMiddlePoint.TabIndex = 60;
            this.DXLabelMiddlePoint.Text = "Middle Point Marker";
            // 
            // PalEnumComboMiddlePoint
            // 
            this.TLPanelStatistics.SetColumnSpan(this.PalEnumComboMiddlePoint, 2);
            this.PalEnumComboMiddlePoint.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalEnumComboMiddlePoint.Location = new System.Drawing.Point(167, 3);
            this.PalEnumComboMiddlePoint.Name = "PalEnumComboMiddlePoint";
            this.PalEnumComboMiddlePoint.Properties.AutoComplete = false;
            this.PalEnumComboMiddlePoint.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PalEnumComboMiddlePoint.SelectedEnum = int.MinValue;
            this.PalEnumComboMiddlePoint.Size = new System.Drawing.Size(213, 20);
            this.PalEnumComboMiddlePoint.TabIndex = 61;
            // 
            // DXGroupDisplay
            // 
            this.DXGroupDisplay.Appearance.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(235)))), ((int)(((byte)(236)))), ((int)(((byte)(239)))));
            this.DXGroupDisplay.Appearance.Options.UseBackColor = true;
            this.DXGroupDisplay.AutoSize = true;
            this.DXGroupDisplay.Controls.Add(this.TLPanelDisplay);
            this.DXGroupDisplay.CustomHeaderButtons.AddRange(new DevExpress.XtraEditors.ButtonPanel.IBaseButton[] {
            new DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("Automatic", true, buttonImageOptions3, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", -1, true, null, true, false, true, null, -1)});
            this.DXGroupDisplay.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText;
            this.DXGroupDisplay.Dock = System.Windows.Forms.DockStyle.Fill;
            this.DXGroupDisplay.Location = new System.Drawing.Point(0, 513);
            this.DXGroupDisplay.Margin = new System.Windows.Forms.Padding(0);
            this.DXGroupDisplay.Name = "DXGroupDisplay";
            this.DXGroupDisplay.Padding = new System.Windows.Forms.Padding(7, 5, 7, 5);
            this.DXGroupDisplay.Size = new System.Drawing.Size(401, 61);
            this.DXGroupDisplay.TabIndex = 68;
            this.DXGroupDisplay.Text = "Display";
            this.DXGroupDisplay.CustomButtonUnchecked += new DevExpress.XtraBars.Docking2010.BaseButtonEventHandler(this.CustomButtonCheckedChanged);
            this.DXGroupDisplay.CustomButtonChecked += new DevExpress.XtraBars.Docking2010.BaseButtonEventHandler(this.CustomButtonCheckedChanged);
            // 
            // TLPanelDisplay
            // 
            this.TLPanelDisplay.AutoSize = true;
            this.TLPanelDisplay.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.TLPanelDisplay.ColumnCount = 3;
            this.TLPanelDisplay.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
            this.TLPanelDisplay.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
            this.TLPanelDisplay.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
            this.TLPanelDisplay.Controls.Add(this.DXCheckDisplaySemiTransparentColors, 0, 0);
            this.TLPanelDisplay.Controls.Add(this.DXCheckDisplayTaskNames, 1, 0);
            this.TLPanelDisplay.Controls.Add(this.DXCheckDisplayCriticalPath, 2, 0);
            this.TLPanelDisplay.Dock = System.Windows.Forms.DockStyle.Top;
            this.TLPanelDisplay.Location = new System.Drawing.Point(9, 28);
            this.TLPanelDisplay.Name = "TLPanelDisplay";
            this.TLPanelDisplay.RowCount = 1;
            this.TLPanelDisplay.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPanelDisplay.Size = new System.Drawing.Size(383, 26);
            this.TLPanelDisplay.TabIndex = 69;
            // 
            // DXCheckDisplaySemiTransparentColors
            // 
            this.DXCheckDisplaySemiTransparentColors.Dock = System.Windows.Forms.DockStyle.Fill;
            this.DXCheckDisplaySemiTransparentColors.Location = new System.Drawing.Point(3, 3);
            this.DXCheckDisplaySemiTransparentColors.Name = "DXCheckDisplaySemiTransparentColors";
            this.DXCheckDisplaySemiTransparentColors.Properties.Caption = "Semi-Transparent";
            this.DXCheckDisplaySemiTransparentColors.Size = new System.Drawing.Size(121, 20);
            this.DXCheckDisplaySemiTransparentColors.TabIndex = 70;
            this.DXCheckDisplaySemiTransparentColors.CheckedChanged += new System.EventHandler(this.DXCheckDisplaySemiTransparentColors_CheckedChanged);
            // 
            // DXCheckDisplayTaskNames
            // 
            this.DXCheckDisplayTaskNames.Dock = System.Windows.Forms.DockStyle.Fill;
            this.DXCheckDisplayTaskNames.Location = new System.Drawing.Point(130, 3);
            this.DXCheckDisplayTaskNames.Name = "DXCheckDisplayTaskNames";
            this.DXCheckDisplayTaskNames.Properties.Caption = "Task Names";
            this.DXCheckDisplayTaskNames.Size = new System.Drawing.Size(121, 20);
            this.DXCheckDisplayTaskNames.TabIndex = 71;
            // 
            // DXCheckDisplayCriticalPath
            // 
            this.DXCheckDisplayCriticalPath.Dock = System.Windows.Forms.DockStyle.Top;
            this.DXCheckDisplayCriticalPath.Location = new System.Drawing.Point(257, 3);
            this.DXCheckDisplayCriticalPath.Name = "DXCheckDisplayCriticalPath";
            this.DXCheckDisplayCriticalPath.Properties.Caption = "Critical Path";
            this.DXCheckDisplayCriticalPath.Size = new System.Drawing.Size(123, 20);
            this.DXCheckDisplayCriticalPath.TabIndex = 72;
            // 
            // DXGroupColors
            // 
            this.DXGroupColors.Appearance.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(235)))), ((int)(((byte)(236)))), ((int)(((byte)(239)))));
            this.DXGroupColors.Appearance.Options.UseBackColor = true;
            this.DXGroupColors.AutoSize = true;
            this.DXGroupColors.Controls.Add(this.TLPanelColors);
            this.DXGroupColors.CustomHeaderButtons.AddRange(new DevExpress.XtraEditors.ButtonPanel.IBaseButton[] {
            new DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("Automatic", true, buttonImageOptions4, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", -1, true, null, true, false, true, null, -1)});
            this.DXGroupColors.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText;
            this.DXGroupColors.Dock = System.Windows.Forms.DockStyle.Top;
            this.DXGroupColors.Location = new System.Drawing.Point(0, 0);
            this.DXGroupColors.Margin = new System.Windows.Forms.Padding(0, 0, 0, 10);
            this.DXGroupColors.Name = "DXGroupColors";
            this.DXGroupColors.Padding = new System.Windows.Forms.Padding(7, 5, 7, 5);
            this.DXGroupColors.Size = new System.Drawing.Size(401, 287);
            this.DXGroupColors.TabIndex = 4;
            this.DXGroupColors.Text = "Colors";
            this.DXGroupColors.CustomButtonUnchecked += new DevExpress.XtraBars.Docking2010.BaseButtonEventHandler(this.CustomButtonCheckedChanged);
            this.DXGroupColors.CustomButtonChecked += new DevExpress.XtraBars.Docking2010.BaseButtonEventHandler(this.CustomButtonCheckedChanged);
            // 
            // TLPanelColors
            // 
            this.TLPanelColors.AutoSize = true;
            this.TLPanelColors.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.TLPanelColors.ColumnCount = 3;
            this.TLPanelColors.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 43F));
            this.TLPanelColors.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 28.5F));
            this.TLPanelColors.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 28.5F));
            this.TLPanelColors.Controls.Add(this.PalColorTaskProbabilisticIteration, 2, 6);
            this.TLPanelColors.Controls.Add(this.PalColorTaskProbabilisticOriginal, 1, 6);
            this.TLPanelColors.Controls.Add(this.PalColorSummaryTaskProbabilisticIteration, 2, 5);
            this.TLPanelColors.Controls.Add(this.PalColorTaskProbabilisticBar, 1, 7);
            this.TLPanelColors.Controls.Add(this.PalColorTaskStandardIteration, 2, 2);
            this.TLPanelColors.Controls.Add(this.PalColorTaskStandardOriginal, 1, 2);
            this.TLPanelColors.Controls.Add(this.PalColorSummaryTaskProbabilisticOriginal, 1, 5);
            this.TLPanelColors.Controls.Add(this.DXLabelProbabilisticBarColor, 0, 7);
            this.TLPanelColors.Controls.Add(this.DXLabelTaskProbabilisticColor, 0, 6);
            this.TLPanelColors.Controls.Add(this.DXLabelSummaryTaskProbabilisticColor, 0, 5);
            this.TLPanelColors.Controls.Add(this.DXLabelModeProbabilistic, 0, 4);
            this.TLPanelColors.Controls.Add(this.DXLabelTaskStandardColor, 0, 2);
            this.TLPanelColors.Controls.Add(this.DXLabelModeStandard, 0, 0);
            this.TLPanelColors.Controls.Add(this.DXLabelSummaryTaskStandardColor, 0, 1);
            this.TLPanelColors.Controls.Add(this.DXLabelModeStandardIteration, 2, 0);
            this.TLPanelColors.Controls.Add(this.DXLabelModeProbabilisticIteration, 2, 4);
            this.TLPanelColors.Controls.Add(this.PalColorTaskProbabilisticMarkers, 1, 9);
            this.TLPanelColors.Controls.Add(this.DXLabelTaskProbabilisticMarkersColor, 0, 9);
            this.TLPanelColors.Controls.Add(this.PalColorTaskProbabilisticTails, 1, 8);
            this.TLPanelColors.Controls.Add(this.DXLabelTaskProbabilisticTailsColor, 0, 8);
            this.TLPanelColors.Controls.Add(this.PalColorTaskBaselineOriginal, 2, 3);
            this.TLPanelColors.Controls.Add(this.DXLabelBaselineStandardColor, 0, 3);
            this.TLPanelColors.Controls.Add(this.PalColorSummaryTaskStandardIteration, 2, 1);
            this.TLPanelColors.Controls.Add(this.DXLabelModeProbabilisticOriginal, 1, 4);
            this.TLPanelColors.Controls.Add(this.DXLabelModeStandardOriginal, 1, 0);
            this.TLPanelColors.Controls.Add(this.PalColorSummaryTaskStandardOriginal, 1, 1);
            this.TLPanelColors.Dock = System.Windows.Forms.DockStyle.Top;
            this.TLPanelColors.Location = new System.Drawing.Point(9, 28);
            this.TLPanelColors.Name = "TLPanelColors";
            this.TLPanelColors.RowCount = 10;
            this.TLPanelColors.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPanelColors.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPanelColors.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPanelColors.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPanelColors.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPanelColors.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPanelColors.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPanelColors.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPanelColors.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPanelColors.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPanelColors.Size = new System.Drawing.Size(383, 252);
            this.TLPanelColors.TabIndex = 5;
            // 
            // PalColorTaskProbabilisticIteration
            // 
            this.PalColorTaskProbabilisticIteration.DefaultColor = System.Drawing.Color.Black;
            this.PalColorTaskProbabilisticIteration.Dock = System.Windows.Forms.DockStyle.Top;
            this.PalColorTaskProbabilisticIteration.EditValue = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.PalColorTaskProbabilisticIteration.Location = new System.Drawing.Point(276, 151);
            this.PalColorTaskProbabilisticIteration.Name = "PalColorTaskProbabilisticIteration";
            this.PalColorTaskProbabilisticIteration.Properties.AutomaticColor = System.Drawing.Color.Black;
            this.PalColorTaskProbabilisticIteration.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PalColorTaskProbabilisticIteration.SemitransparentDisplay = false;
            this.PalColorTaskProbabilisticIteration.Size = new System.Drawing.Size(104, 20);
            this.PalColorTaskProbabilisticIteration.TabIndex = 33;
            // 
            // PalColorTaskProbabilisticOriginal
            // 
            this.PalColorTaskProbabilisticOriginal.DefaultColor = System.Drawing.Color.Black;
            this.PalColorTaskProbabilisticOriginal.Dock = System.Windows.Forms.DockStyle.Top;
            this.PalColorTaskProbabilisticOriginal.EditValue = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.PalColorTaskProbabilisticOriginal.Location = new System.Drawing.Point(167, 151);
            this.PalColorTaskProbabilisticOriginal.Name = "PalColorTaskProbabilisticOriginal";
            this.PalColorTaskProbabilisticOriginal.Properties.AutomaticColor = System.Drawing.Color.Black;
            this.PalColorTaskProbabilisticOriginal.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PalColorTaskProbabilisticOriginal.SemitransparentDisplay = false;
            this.PalColorTaskProbabilisticOriginal.Size = new System.Drawing.Size(103, 20);
            this.PalColorTaskProbabilisticOriginal.TabIndex = 31;
            // 
            // PalColorSummaryTaskProbabilisticIteration
            // 
            this.PalColorSummaryTaskProbabilisticIteration.DefaultColor = System.Drawing.Color.Black;
            this.PalColorSummaryTaskProbabilisticIteration.Dock = System.Windows.Forms.DockStyle.Top;
            this.PalColorSummaryTaskProbabilisticIteration.EditValue = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.PalColorSummaryTaskProbabilisticIteration.Location = new System.Drawing.Point(276, 125);
            this.PalColorSummaryTaskProbabilisticIteration.Name = "PalColorSummaryTaskProbabilisticIteration";
            this.PalColorSummaryTaskProbabilisticIteration.Properties.AutomaticColor = System.Drawing.Color.Black;
            this.PalColorSummaryTaskProbabilisticIteration.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PalColorSummaryTaskProbabilisticIteration.SemitransparentDisplay = false;
            this.PalColorSummaryTaskProbabilisticIteration.Size = new System.Drawing.Size(104, 20);
            this.PalColorSummaryTaskProbabilisticIteration.TabIndex = 28;
            // 
            // PalColorTaskProbabilisticBar
            // 
            this.TLPanelColors.SetColumnSpan(this.PalColorTaskProbabilisticBar, 2);
            this.PalColorTaskProbabilisticBar.DefaultColor = System.Drawing.Color.Black;
            this.PalColorTaskProbabilisticBar.Dock = System.Windows.Forms.DockStyle.Top;
            this.PalColorTaskProbabilisticBar.EditValue = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.PalColorTaskProbabilisticBar.Location = new System.Drawing.Point(167, 177);
            this.PalColorTaskProbabilisticBar.Name = "PalColorTaskProbabilisticBar";
            this.PalColorTaskProbabilisticBar.Properties.AutomaticColor = System.Drawing.Color.Black;
            this.PalColorTaskProbabilisticBar.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PalColorTaskProbabilisticBar.SemitransparentDisplay = false;
            this.PalColorTaskProbabilisticBar.Size = new System.Drawing.Size(213, 20);
            this.PalColorTaskProbabilisticBar.TabIndex = 36;
            // 
            // PalColorTaskStandardIteration
            // 
            this.PalColorTaskStandardIteration.DefaultColor = System.Drawing.Color.Black;
            this.PalColorTaskStandardIteration.Dock = System.Windows.Forms.DockStyle.Top;
            this.PalColorTaskStandardIteration.EditValue = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.PalColorTaskStandardIteration.Location = new System.Drawing.Point(276, 51);
            this.PalColorTaskStandardIteration.Name = "PalColorTaskStandardIteration";
            this.PalColorTaskStandardIteration.Properties.AutomaticColor = System.Drawing.Color.Black;
            this.PalColorTaskStandardIteration.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PalColorTaskStandardIteration.SemitransparentDisplay = false;
            this.PalColorTaskStandardIteration.Size = new System.Drawing.Size(104, 20);
            this.PalColorTaskStandardIteration.TabIndex = 17;
            // 
            // PalColorTaskStandardOriginal
            // 
            this.PalColorTaskStandardOriginal.DefaultColor = System.Drawing.Color.Black;
            this.PalColorTaskStandardOriginal.Dock = System.Windows.Forms.DockStyle.Top;
            this.PalColorTaskStandardOriginal.EditValue = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.PalColorTaskStandardOriginal.Location = new System.Drawing.Point(167, 51);
            this.PalColorTaskStandardOriginal.Name = "PalColorTaskStandardOriginal";
            this.PalColorTaskStandardOriginal.Properties.AutomaticColor = System.Drawing.Color.Black;
            this.PalColorTaskStandardOriginal.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PalColorTaskStandardOriginal.SemitransparentDisplay = false;
            this.PalColorTaskStandardOriginal.Size = new System.Drawing.Size(103, 20);
            this.PalColorTaskStandardOriginal.TabIndex = 15;
            // 
            // PalColorSummaryTaskProbabilisticOriginal
            // 
            this.PalColorSummaryTaskProbabilisticOriginal.DefaultColor = System.Drawing.Color.Black;
            this.PalColorSummaryTaskProbabilisticOriginal.Dock = System.Windows.Forms.DockStyle.Top;
            this.PalColorSummaryTaskProbabilisticOriginal.EditValue = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.PalColorSummaryTaskProbabilisticOriginal.Location = new System.Drawing.Point(167, 125);
            this.PalColorSummaryTaskProbabilisticOriginal.Name = "PalColorSummaryTaskProbabilisticOriginal";
            this.PalColorSummaryTaskProbabilisticOriginal.Properties.AutomaticColor = System.Drawing.Color.Black;
            this.PalColorSummaryTaskProbabilisticOriginal.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PalColorSummaryTaskProbabilisticOriginal.SemitransparentDisplay = false;
            this.PalColorSummaryTaskProbabilisticOriginal.Size = new System.Drawing.Size(103, 20);
            this.PalColorSummaryTaskProbabilisticOriginal.TabIndex = 26;
            // 
            // DXLabelProbabilisticBarColor
            // 
            this.DXLabelProbabilisticBarColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.DXLabelProbabilisticBarColor.Dock = System.Windows.Forms.DockStyle.Top;
            this.DXLabelProbabilisticBarColor.Location = new System.Drawing.Point(3, 180);
            this.DXLabelProbabilisticBarColor.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            this.DXLabelProbabilisticBarColor.Name = "DXLabelProbabilisticBarColor";
            this.DXLabelProbabilisticBarColor.Size = new System.Drawing.Size(75, 13);
            this.DXLabelProbabilisticBarColor.TabIndex = 35;
            this.DXLabelProbabilisticBarColor.Text = "Probabilistic Bar";
            // 
            // DXLabelTaskProbabilisticColor
            // 
            this.DXLabelTaskProbabilisticColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.DXLabelTaskProbabilisticColor.Dock = System.Windows.Forms.DockStyle.Top;
            this.DXLabelTaskProbabilisticColor.Location = new System.Drawing.Point(3, 154);
            this.DXLabelTaskProbabilisticColor.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            this.DXLabelTaskProbabilisticColor.Name = "DXLabelTaskProbabilisticColor";
            this.DXLabelTaskProbabilisticColor.Size = new System.Drawing.Size(22, 13);
            this.DXLabelTaskProbabilisticColor.TabIndex = 30;
            this.DXLabelTaskProbabilisticColor.Text = "Task";
            // 
            // DXLabelSummaryTaskProbabilisticColor
            // 
            this.DXLabelSummaryTaskProbabilisticColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.DXLabelSummaryTaskProbabilisticColor.Dock = System.Windows.Forms.DockStyle.Top;
            this.DXLabelSummaryTaskProbabilisticColor.Location = new System.Drawing.Point(3, 128);
            this.DXLabelSummaryTaskProbabilisticColor.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            this.DXLabelSummaryTaskProbabilisticColor.Name = "DXLabelSummaryTaskProbabilisticColor";
            this.DXLabelSummaryTaskProbabilisticColor.Size = new System.Drawing.Size(69, 13);
            this.DXLabelSummaryTaskProbabilisticColor.TabIndex = 25;
            this.DXLabelSummaryTaskProbabilisticColor.Text = "Summary Task";
            // 
            // DXLabelModeProbabilistic
            // 
            this.DXLabelModeProbabilistic.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.DXLabelModeProbabilistic.Appearance.Options.UseFont = true;
            this.DXLabelModeProbabilistic.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.DXLabelModeProbabilistic.Dock = System.Windows.Forms.DockStyle.Top;
            this.DXLabelModeProbabilistic.Location = new System.Drawing.Point(3, 106);
            this.DXLabelModeProbabilistic.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            this.DXLabelModeProbabilistic.Name = "DXLabelModeProbabilistic";
            this.DXLabelModeProbabilistic.Size = new System.Drawing.Size(69, 13);
            this.DXLabelModeProbabilistic.TabIndex = 22;
            this.DXLabelModeProbabilistic.Text = "Probabilistic";
            // 
            // DXLabelTaskStandardColor
            // 
            this.DXLabelTaskStandardColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.DXLabelTaskStandardColor.Dock = System.Windows.Forms.DockStyle.Top;
            this.DXLabelTaskStandardColor.Location = new System.Drawing.Point(3, 54);
            this.DXLabelTaskStandardColor.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            this.DXLabelTaskStandardColor.Name = "DXLabelTaskStandardColor";
            this.DXLabelTaskStandardColor.Size = new System.Drawing.Size(22, 13);
            this.DXLabelTaskStandardColor.TabIndex = 14;
            this.DXLabelTaskStandardColor.Text = "Task";
            // 
            // DXLabelModeStandard
            // 
            this.DXLabelModeStandard.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.DXLabelModeStandard.Appearance.Options.UseFont = true;
            this.DXLabelModeStandard.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.DXLabelModeStandard.Dock = System.Windows.Forms.DockStyle.Top;
            this.DXLabelModeStandard.Location = new System.Drawing.Point(3, 6);
            this.DXLabelModeStandard.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            this.DXLabelModeStandard.Name = "DXLabelModeStandard";
            this.DXLabelModeStandard.Size = new System.Drawing.Size(52, 13);
            this.DXLabelModeStandard.TabIndex = 6;
            this.DXLabelModeStandard.Text = "Standard";
            // 
            // DXLabelSummaryTaskStandardColor
            // 
            this.DXLabelSummaryTaskStandardColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.DXLabelSummaryTaskStandardColor.Dock = System.Windows.Forms.DockStyle.Top;
            this.DXLabelSummaryTaskStandardColor.Location = new System.Drawing.Point(3, 28);
            this.DXLabelSummaryTaskStandardColor.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            this.DXLabelSummaryTaskStandardColor.Name = "DXLabelSummaryTaskStandardColor";
            this.DXLabelSummaryTaskStandardColor.Size = new System.Drawing.Size(69, 13);
            this.DXLabelSummaryTaskStandardColor.TabIndex = 9;
            this.DXLabelSummaryTaskStandardColor.Text = "Summary Task";
            // 
            // DXLabelModeStandardIteration
            // 
            this.DXLabelModeStandardIteration.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.DXLabelModeStandardIteration.Appearance.Options.UseFont = true;
            this.DXLabelModeStandardIteration.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.DXLabelModeStandardIteration.Dock = System.Windows.Forms.DockStyle.Top;
            this.DXLabelModeStandardIteration.Location = new System.Drawing.Point(276, 6);
            this.DXLabelModeStandardIteration.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            this.DXLabelModeStandardIteration.Name = "DXLabelModeStandardIteration";
            this.DXLabelModeStandardIteration.Size = new System.Drawing.Size(51, 13);
            this.DXLabelModeStandardIteration.TabIndex = 8;
            this.DXLabelModeStandardIteration.Text = "Iteration";
            // 
            // DXLabelModeProbabilisticIteration
            // 
            this.DXLabelModeProbabilisticIteration.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.DXLabelModeProbabilisticIteration.Appearance.Options.UseFont = true;
            this.DXLabelModeProbabilisticIteration.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.DXLabelModeProbabilisticIteration.Dock = System.Windows.Forms.DockStyle.Top;
            this.DXLabelModeProbabilisticIteration.Location = new System.Drawing.Point(276, 106);
            this.DXLabelModeProbabilisticIteration.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            this.DXLabelModeProbabilisticIteration.Name = "DXLabelModeProbabilisticIteration";
            this.DXLabelModeProbabilisticIteration.Size = new System.Drawing.Size(51, 13);
            this.DXLabelModeProbabilisticIteration.TabIndex = 24;
            this.DXLabelModeProbabilisticIteration.Text = "Iteration";
            // 
            // PalColorTaskProbabilisticMarkers
            // 
            this.TLPanelColors.SetColumnSpan(this.PalColorTaskProbabilisticMarkers, 2);
            this.PalColorTaskProbabilisticMarkers.DefaultColor = System.Drawing.Color.Black;
            this.PalColorTaskProbabilisticMarkers.Dock = System.Windows.Forms.DockStyle.Top;
            this.PalColorTaskProbabilisticMarkers.EditValue = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.PalColorTaskProbabilisticMarkers.Location = new System.Drawing.Point(167, 229);
            this.PalColorTaskProbabilisticMarkers.Name = "PalColorTaskProbabilisticMarkers";
            this.PalColorTaskProbabilisticMarkers.Properties.AutomaticColor = System.Drawing.Color.Black;
            this.PalColorTaskProbabilisticMarkers.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PalColorTaskProbabilisticMarkers.SemitransparentDisplay = false;
            this.PalColorTaskProbabilisticMarkers.Size = new System.Drawing.Size(213, 20);
            this.PalColorTaskProbabilisticMarkers.TabIndex = 42;
            // 
            // DXLabelTaskProbabilisticMarkersColor
            // 
            this.DXLabelTaskProbabilisticMarkersColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.DXLabelTaskProbabilisticMarkersColor.Dock = System.Windows.Forms.DockStyle.Top;
            this.DXLabelTaskProbabilisticMarkersColor.Location = new System.Drawing.Point(3, 232);
            this.DXLabelTaskProbabilisticMarkersColor.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            this.DXLabelTaskProbabilisticMarkersColor.Name = "DXLabelTaskProbabilisticMarkersColor";
            this.DXLabelTaskProbabilisticMarkersColor.Size = new System.Drawing.Size(97, 13);
            this.DXLabelTaskProbabilisticMarkersColor.TabIndex = 41;
            this.DXLabelTaskProbabilisticMarkersColor.Text = "Probabilistic Markers";
            // 
            // PalColorTaskProbabilisticTails
            // 
            this.TLPanelColors.SetColumnSpan(this.PalColorTaskProbabilisticTails, 2);
            this.PalColorTaskProbabilisticTails.DefaultColor = System.Drawing.Color.Black;
            this.PalColorTaskProbabilisticTails.Dock = System.Windows.Forms.DockStyle.Top;
            this.PalColorTaskProbabilisticTails.EditValue = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.PalColorTaskProbabilisticTails.Location = new System.Drawing.Point(167, 203);
            this.PalColorTaskProbabilisticTails.Name = "PalColorTaskProbabilisticTails";
            this.PalColorTaskProbabilisticTails.Properties.AutomaticColor = System.Drawing.Color.Black;
            this.PalColorTaskProbabilisticTails.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PalColorTaskProbabilisticTails.SemitransparentDisplay = false;
            this.PalColorTaskProbabilisticTails.Size = new System.Drawing.Size(213, 20);
            this.PalColorTaskProbabilisticTails.TabIndex = 39;
            // 
            // DXLabelTaskProbabilisticTailsColor
            // 
            this.DXLabelTaskProbabilisticTailsColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.DXLabelTaskProbabilisticTailsColor.Dock = System.Windows.Forms.DockStyle.Top;
            this.DXLabelTaskProbabilisticTailsColor.Location = new System.Drawing.Point(3, 206);
            this.DXLabelTaskProbabilisticTailsColor.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            this.DXLabelTaskProbabilisticTailsColor.Name = "DXLabelTaskProbabilisticTailsColor";
            this.DXLabelTaskProbabilisticTailsColor.Size = new System.Drawing.Size(80, 13);
            this.DXLabelTaskProbabilisticTailsColor.TabIndex = 38;
            this.DXLabelTaskProbabilisticTailsColor.Text = "Probabilistic Tails";
            // 
            // PalColorTaskBaselineOriginal
            // 
            this.PalColorTaskBaselineOriginal.DefaultColor = System.Drawing.Color.Black;
            this.PalColorTaskBaselineOriginal.Dock = System.Windows.Forms.DockStyle.Top;
            this.PalColorTaskBaselineOriginal.EditValue = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.PalColorTaskBaselineOriginal.Location = new System.Drawing.Point(276, 77);
            this.PalColorTaskBaselineOriginal.Name = "PalColorTaskBaselineOriginal";
            this.PalColorTaskBaselineOriginal.Properties.AutomaticColor = System.Drawing.Color.Black;
            this.PalColorTaskBaselineOriginal.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PalColorTaskBaselineOriginal.SemitransparentDisplay = false;
            this.PalColorTaskBaselineOriginal.Size = new System.Drawing.Size(104, 20);
            this.PalColorTaskBaselineOriginal.TabIndex = 20;
            // 
            // DXLabelBaselineStandardColor
            // 
            this.DXLabelBaselineStandardColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.DXLabelBaselineStandardColor.Dock = System.Windows.Forms.DockStyle.Top;
            this.DXLabelBaselineStandardColor.Location = new System.Drawing.Point(3, 80);
            this.DXLabelBaselineStandardColor.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            this.DXLabelBaselineStandardColor.Name = "DXLabelBaselineStandardColor";
            this.DXLabelBaselineStandardColor.Size = new System.Drawing.Size(39, 13);
            this.DXLabelBaselineStandardColor.TabIndex = 19;
            this.DXLabelBaselineStandardColor.Text = "Baseline";
            // 
            // PalColorSummaryTaskStandardIteration
            // 
            this.PalColorSummaryTaskStandardIteration.DefaultColor = System.Drawing.Color.Black;
            this.PalColorSummaryTaskStandardIteration.Dock = System.Windows.Forms.DockStyle.Top;
            this.PalColorSummaryTaskStandardIteration.EditValue = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.PalColorSummaryTaskStandardIteration.Location = new System.Drawing.Point(276, 25);
            this.PalColorSummaryTaskStandardIteration.Name = "PalColorSummaryTaskStandardIteration";
            this.PalColorSummaryTaskStandardIteration.Properties.AutomaticColor = System.Drawing.Color.Black;
            this.PalColorSummaryTaskStandardIteration.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PalColorSummaryTaskStandardIteration.SemitransparentDisplay = false;
            this.PalColorSummaryTaskStandardIteration.Size = new System.Drawing.Size(104, 20);
            this.PalColorSummaryTaskStandardIteration.TabIndex = 12;
            // 
            // DXLabelModeProbabilisticOriginal
            // 
            this.DXLabelModeProbabilisticOriginal.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.DXLabelModeProbabilisticOriginal.Appearance.Options.UseFont = true;
            this.DXLabelModeProbabilisticOriginal.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.DXLabelModeProbabilisticOriginal.Dock = System.Windows.Forms.DockStyle.Top;
            this.DXLabelModeProbabilisticOriginal.Location = new System.Drawing.Point(167, 106);
            this.DXLabelModeProbabilisticOriginal.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            this.DXLabelModeProbabilisticOriginal.Name = "DXLabelModeProbabilisticOriginal";
            this.DXLabelModeProbabilisticOriginal.Size = new System.Drawing.Size(43, 13);
            this.DXLabelModeProbabilisticOriginal.TabIndex = 23;
            this.DXLabelModeProbabilisticOriginal.Text = "Original";
            // 
            // DXLabelModeStandardOriginal
            // 
            this.DXLabelModeStandardOriginal.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.DXLabelModeStandardOriginal.Appearance.Options.UseFont = true;
            this.DXLabelModeStandardOriginal.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
            this.DXLabelModeStandardOriginal.Dock = System.Windows.Forms.DockStyle.Top;
            this.DXLabelModeStandardOriginal.Location = new System.Drawing.Point(167, 6);
            this.DXLabelModeStandardOriginal.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            this.DXLabelModeStandardOriginal.Name = "DXLabelModeStandardOriginal";
            this.DXLabelModeStandardOriginal.Size = new System.Drawing.Size(43, 13);
            this.DXLabelModeStandardOriginal.TabIndex = 7;
            this.DXLabelModeStandardOriginal.Text = "Original";
            // 
            // PalColorSummaryTaskStandardOriginal
            // 
            this.PalColorSummaryTaskStandardOriginal.DefaultColor = System.Drawing.Color.Black;
            this.PalColorSummaryTaskStandardOriginal.Dock = System.Windows.Forms.DockStyle.Top;
            this.PalColorSummaryTaskStandardOriginal.EditValue = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.PalColorSummaryTaskStandardOriginal.Location = new System.Drawing.Point(167, 25);
            this.PalColorSummaryTaskStandardOriginal.Name = "PalColorSummaryTaskStandardOriginal";
            this.PalColorSummaryTaskStandardOriginal.Properties.AutomaticColor = System.Drawing.Color.Black;
            this.PalColorSummaryTaskStandardOriginal.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PalColorSummaryTaskStandardOriginal.SemitransparentDisplay = false;
            this.PalColorSummaryTaskStandardOriginal.Size = new System.Drawing.Size(103, 20);
            this.PalColorSummaryTaskStandardOriginal.TabIndex = 10;
            // 
            // GanttChartOptionsDialog
            // 
            this.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace;
            this.Appearance.Options.UseBackColor = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.ClientSize = new System.Drawing.Size(411, 630);
            this.Location = new System.Drawing.Point(0, 0);
            this.Name = "GanttChartOptionsDialog";
            this.Controls.SetChildIndex(this.DXPanelRoot, 0);
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelBottom)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelMain)).EndInit();
            this.DXPanelMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelRoot)).EndInit();
            this.DXPanelRoot.ResumeLayout(false);
            this.TLPanelMain.ResumeLayout(false);
            this.TLPanelMain.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXGroupCriticalPath)).EndInit();
            this.DXGroupCriticalPath.ResumeLayout(false);
            this.DXGroupCriticalPath.PerformLayout();
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorCriticalPathIterationTasks.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorCriticalPathOriginalTasks.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXFillStyleComboOriginalTasks.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXFillStyleComboIterationTasks.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXGroupStatistics)).EndInit();
            this.DXGroupStatistics.ResumeLayout(false);
            this.DXGroupStatistics.PerformLayout();
            this.TLPanelStatistics.ResumeLayout(false);
            this.TLPanelStatistics.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PalComboFinishPTail.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalComboStartPTail.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalEnumComboMiddlePoint.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXGroupDisplay)).EndInit();
            this.DXGroupDisplay.ResumeLayout(false);
            this.DXGroupDisplay.PerformLayout();
            this.TLPanelDisplay.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.DXCheckDisplaySemiTransparentColors.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXCheckDisplayTaskNames.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXCheckDisplayCriticalPath.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXGroupColors)).EndInit();
            this.DXGroupColors.ResumeLayout(false);
            this.DXGroupColors.PerformLayout();
            this.TLPanelColors.ResumeLayout(false);
            this.TLPanelColors.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorTaskProbabilisticIteration.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorTaskProbabilisticOriginal.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorSummaryTaskProbabilisticIteration.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorTaskProbabilisticBar.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorTaskStandardIteration.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorTaskStandardOriginal.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorSummaryTaskProbabilisticOriginal.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorTaskProbabilisticMarkers.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorTaskProbabilisticTails.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorTaskBaselineOriginal.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorSummaryTaskStandardIteration.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalColorSummaryTaskStandardOriginal.Properties)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion
        internal System.Windows.Forms.TableLayoutPanel TLPanelMain;
        internal DevExpress.XtraEditors.GroupControl DXGroupStatistics;
        internal System.Windows.Forms.TableLayoutPanel TLPanelStatistics;
        internal Galvator.DT.CoreUI.PalComboEdit PalComboFinishPTail;
        internal DevExpress.XtraEditors.LabelControl DXLabelPTails;
        internal Galvator.DT.CoreUI.PalComboEdit PalComboStartPTail;
        internal DevExpress.XtraEditors.LabelControl DXLabelMiddlePoint;
        internal Galvator.DT.CoreUI.PalEnumCombo PalEnumComboMiddlePoint;
        internal DevExpress.XtraEditors.GroupControl DXGroupDisplay;
        internal System.Windows.Forms.TableLayoutPanel TLPanelDisplay;
        internal DevExpress.XtraEditors.CheckEdit DXCheckDisplaySemiTransparentColors;
        internal DevExpress.XtraEditors.CheckEdit DXCheckDisplayTaskNames;
        internal DevExpress.XtraEditors.GroupControl DXGroupColors;
        internal System.Windows.Forms.TableLayoutPanel TLPanelColors;
        internal Galvator.DT.CoreUI.PalColorPicker PalColorTaskProbabilisticIteration;
        internal Galvator.DT.CoreUI.PalColorPicker PalColorTaskProbabilisticOriginal;
        internal Galvator.DT.CoreUI.PalColorPicker PalColorSummaryTaskProbabilisticIteration;
        internal Galvator.DT.CoreUI.PalColorPicker PalColorTaskProbabilisticBar;
        internal Galvator.DT.CoreUI.PalColorPicker PalColorTaskStandardIteration;
        internal Galvator.DT.CoreUI.PalColorPicker PalColorTaskStandardOriginal;
        internal Galvator.DT.CoreUI.PalColorPicker PalColorSummaryTaskProbabilisticOriginal;
        internal DevExpress.XtraEditors.LabelControl DXLabelProbabilisticBarColor;
        internal DevExpress.XtraEditors.LabelControl DXLabelTaskProbabilisticColor;
        internal DevExpress.XtraEditors.LabelControl DXLabelSummaryTaskProbabilisticColor;
        internal DevExpress.XtraEditors.LabelControl DXLabelModeProbabilistic;
        internal DevExpress.XtraEditors.LabelControl DXLabelTaskStandardColor;
        internal DevExpress.XtraEditors.LabelControl DXLabelModeStandard;
        internal DevExpress.XtraEditors.LabelControl DXLabelSummaryTaskStandardColor;
        internal DevExpress.XtraEditors.LabelControl DXLabelModeStandardIteration;
        internal DevExpress.XtraEditors.LabelControl DXLabelModeProbabilisticIteration;
        internal Galvator.DT.CoreUI.PalColorPicker PalColorTaskProbabilisticMarkers;
        internal DevExpress.XtraEditors.LabelControl DXLabelTaskProbabilisticMarkersColor;
        internal Galvator.DT.CoreUI.PalColorPicker PalColorTaskProbabilisticTails;
        internal DevExpress.XtraEditors.LabelControl DXLabelTaskProbabilisticTailsColor;
        internal Galvator.DT.CoreUI.PalColorPicker PalColorTaskBaselineOriginal;
        internal DevExpress.XtraEditors.LabelControl DXLabelBaselineStandardColor;
        internal Galvator.DT.CoreUI.PalColorPicker PalColorSummaryTaskStandardIteration;
        internal DevExpress.XtraEditors.LabelControl DXLabelModeProbabilisticOriginal;
        internal DevExpress.XtraEditors.LabelControl DXLabelModeStandardOriginal;
        internal Galvator.DT.CoreUI.PalColorPicker PalColorSummaryTaskStandardOriginal;
        internal DevExpress.XtraEditors.GroupControl DXGroupCriticalPath;
        internal System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        internal DevExpress.XtraEditors.LabelControl DXLabelCriticalPathIterationTasks;
        internal DevExpress.XtraEditors.LabelControl DXLabelCriticalPathOriginalTasks;
        private Galvator.DT.CoreUI.PalFillStyleCombo DXFillStyleComboOriginalTasks;
        private Galvator.DT.CoreUI.PalFillStyleCombo DXFillStyleComboIterationTasks;
        internal Galvator.DT.CoreUI.PalColorPicker PalColorCriticalPathIterationTasks;
        internal Galvator.DT.CoreUI.PalColorPicker PalColorCriticalPathOriginalTasks;
        private DevExpress.XtraEditors.CheckEdit DXCheckDisplayCriticalPath;
        internal DevExpress.XtraEditors.LabelControl DXLabelCriticalPathColor;
        internal DevExpress.XtraEditors.LabelControl DXLabelCriticalPathPattern;
    }
}
