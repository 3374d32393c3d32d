namespace Galvator.Risk.SRA.Forms {
    partial class SRAProbabilisticReportOptionsDialog {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.palGroupControlReportPlacement = new Galvator.DT.CoreUI.PalGroupControl();
            this.PalRadioGroupReportPlacement = new Galvator.DT.CoreUI.PalRadioGroup();
            this.PalGroupControlOptions = new Galvator.DT.CoreUI.PalGroupControl();
            this.tableLayoutPanel4 = new System.Windows.Forms.TableLayoutPanel();
            this.DXCheckEditHighlightTask = new DevExpress.XtraEditors.CheckEdit();
            this.DXCheckEditDisplayCriticalIndex = new DevExpress.XtraEditors.CheckEdit();
            this.DXLabelControlReportResultsSimulation = new DevExpress.XtraEditors.LabelControl();
            this.PalComboEditSimulationResult = new Galvator.DT.CoreUI.PalComboEdit();
            this.PalComboEditCriticalIndexLimit = new Galvator.DT.CoreUI.PalComboEdit();
            this.PalGroupControlFinishDatesStatistics = new Galvator.DT.CoreUI.PalGroupControl();
            this.tableLayoutPanel3 = new System.Windows.Forms.TableLayoutPanel();
            this.DXLabelControlFinishPercentile = new DevExpress.XtraEditors.LabelControl();
            this.DXLabelControlFinishMid = new DevExpress.XtraEditors.LabelControl();
            this.PalEnumFinishMid = new Galvator.DT.CoreUI.PalEnumCombo();
            this.PalComboEditFinishPercentile = new Galvator.DT.CoreUI.PalComboEdit();
            this.PalGroupControlStartDatesStatistics = new Galvator.DT.CoreUI.PalGroupControl();
            this.tableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
            this.DXLabelControlStartPercentile = new DevExpress.XtraEditors.LabelControl();
            this.DXLabelControlStartMid = new DevExpress.XtraEditors.LabelControl();
            this.PalEnumStartMid = new Galvator.DT.CoreUI.PalEnumCombo();
            this.PalComboEditStartPercentile = new Galvator.DT.CoreUI.PalComboEdit();
            this.DXPanelSeparator3 = new DevExpress.XtraEditors.PanelControl();
            this.DXDropDownButtonDefaults = new DevExpress.XtraEditors.DropDownButton();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelBottom)).BeginInit();
            this.DXPanelBottom.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelMain)).BeginInit();
            this.DXPanelMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelRoot)).BeginInit();
            this.DXPanelRoot.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.palGroupControlReportPlacement)).BeginInit();
            this.palGroupControlReportPlacement.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PalRadioGroupReportPlacement.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalGroupControlOptions)).BeginInit();
            this.PalGroupControlOptions.SuspendLayout();
            this.tableLayoutPanel4.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXCheckEditHighlightTask.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXCheckEditDisplayCriticalIndex.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalComboEditSimulationResult.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalComboEditCriticalIndexLimit.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalGroupControlFinishDatesStatistics)).BeginInit();
            this.PalGroupControlFinishDatesStatistics.SuspendLayout();
            this.tableLayoutPanel3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PalEnumFinishMid.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalComboEditFinishPercentile.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalGroupControlStartDatesStatistics)).BeginInit();
            this.PalGroupControlStartDatesStatistics.SuspendLayout();
            this.tableLayoutPanel2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PalEnumStartMid.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalComboEditStartPercentile.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelSeparator3)).BeginInit();
            this.SuspendLayout();
            // 
            // DXPanelBottom
            // 
            this.DXPanelBottom.Controls.Add(this.DXDropDownButtonDefaults);
            this.DXPanelBottom.Controls.Add(this.DXPanelSeparator3);
            this.DXPanelBottom.Location = new System.Drawing.Point(5, 413);
            this.DXPanelBottom.Size = new System.Drawing.Size(380, 24);
            this.DXPanelBottom.TabIndex = 31;
            this.DXPanelBottom.Controls.SetChildIndex(this.DXPanelSeparator3, 0);
            this.DXPanelBottom.Controls.SetChildIndex(this.DXDropDownButtonDefaults, 0);
            // 
            // DXPanelMain
            // 
            this.DXPanelMain.Controls.Add(this.tableLayoutPanel1);
            this.DXPanelMain.Size = new System.Drawing.Size(380, 403);
            // 
            // DXPanelRoot
            // 
            this.DXPanelRoot.Size = new System.Drawing.Size(390, 442);
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 1;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.Controls.Add(this.palGroupControlReportPlacement, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.PalGroupControlOptions, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.PalGroupControlFinishDatesStatistics, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.PalGroupControlStartDatesStatistics, 0, 0);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 4;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 23.07692F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 23.07692F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 30.76923F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 23.07692F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(380, 403);
            this.tableLayoutPanel1.TabIndex = 3;
            // 
            // palGroupControlReportPlacement
            // 
            this.palGroupControlReportPlacement.Controls.Add(this.PalRadioGroupReportPlacement);
            this.palGroupControlReportPlacement.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText;
            this.palGroupControlReportPlacement.Dock = System.Windows.Forms.DockStyle.Fill;
            this.palGroupControlReportPlacement.Location = new System.Drawing.Point(3, 313);
            this.palGroupControlReportPlacement.Name = "palGroupControlReportPlacement";
            this.palGroupControlReportPlacement.Padding = new System.Windows.Forms.Padding(7, 5, 7, 5);
            this.palGroupControlReportPlacement.Size = new System.Drawing.Size(374, 87);
            this.palGroupControlReportPlacement.TabIndex = 29;
            this.palGroupControlReportPlacement.Text = "Placement";
            // 
            // PalRadioGroupReportPlacement
            // 
            this.PalRadioGroupReportPlacement.Dock = System.Windows.Forms.DockStyle.Top;
            this.PalRadioGroupReportPlacement.Location = new System.Drawing.Point(9, 28);
            this.PalRadioGroupReportPlacement.Margin = new System.Windows.Forms.Padding(0, 3, 3, 3);
            this.PalRadioGroupReportPlacement.Name = "PalRadioGroupReportPlacement";
            this.PalRadioGroupReportPlacement.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.PalRadioGroupReportPlacement.Properties.Appearance.Options.UseBackColor = true;
            this.PalRadioGroupReportPlacement.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.PalRadioGroupReportPlacement.Properties.Columns = 1;
            this.PalRadioGroupReportPlacement.Properties.Items.AddRange(new DevExpress.XtraEditors.Controls.RadioGroupItem[] {
            new DevExpress.XtraEditors.Controls.RadioGroupItem(((byte)(0)), "New Workbook"),
            new DevExpress.XtraEditors.Controls.RadioGroupItem(((byte)(1)), "New Worksheet in Active Workbook")});
            this.PalRadioGroupReportPlacement.Size = new System.Drawing.Size(356, 47);
            this.PalRadioGroupReportPlacement.TabIndex = 30;
            // 
            // PalGroupControlOptions
            // 
            this.PalGroupControlOptions.Controls.Add(this.tableLayoutPanel4);
            this.PalGroupControlOptions.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText;
            this.PalGroupControlOptions.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalGroupControlOptions.Location = new System.Drawing.Point(3, 189);
            this.PalGroupControlOptions.Name = "PalGroupControlOptions";
            this.PalGroupControlOptions.Padding = new System.Windows.Forms.Padding(7, 5, 7, 5);
            this.PalGroupControlOptions.Size = new System.Drawing.Size(374, 118);
            this.PalGroupControlOptions.TabIndex = 20;
            this.PalGroupControlOptions.Text = "Options";
            // 
            // tableLayoutPanel4
            // 
            this.tableLayoutPanel4.ColumnCount = 3;
            this.tableLayoutPanel4.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 55F));
            this.tableLayoutPanel4.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25F));
            this.tableLayoutPanel4.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20F));
            this.tableLayoutPanel4.Controls.Add(this.DXCheckEditHighlightTask, 0, 1);
            this.tableLayoutPanel4.Controls.Add(this.DXCheckEditDisplayCriticalIndex, 0, 0);
            this.tableLayoutPanel4.Controls.Add(this.DXLabelControlReportResultsSimulation, 0, 2);
            this.tableLayoutPanel4.Controls.Add(this.PalComboEditSimulationResult, 1, 2);
            this.tableLayoutPanel4.Controls.Add(this.PalComboEditCriticalIndexLimit, 2, 1);
            this.tableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel4.Location = new System.Drawing.Point(9, 28);
            this.tableLayoutPanel4.Name = "tableLayoutPanel4";
            this.tableLayoutPanel4.RowCount = 3;
            this.tableLayoutPanel4.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33332F));
            this.tableLayoutPanel4.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33334F));
            this.tableLayoutPanel4.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33334F));
            this.tableLayoutPanel4.Size = new System.Drawing.Size(356, 83);
            this.tableLayoutPanel4.TabIndex = 21;
            // 
            // DXCheckEditHighlightTask
            // 
            this.tableLayoutPanel4.SetColumnSpan(this.DXCheckEditHighlightTask, 2);
            this.DXCheckEditHighlightTask.Dock = System.Windows.Forms.DockStyle.Top;
            this.DXCheckEditHighlightTask.Location = new System.Drawing.Point(3, 30);
            this.DXCheckEditHighlightTask.Name = "DXCheckEditHighlightTask";
            this.DXCheckEditHighlightTask.Properties.Caption = "Highlight Critical Tasks with Critical Index >";
            this.DXCheckEditHighlightTask.Size = new System.Drawing.Size(278, 20);
            this.DXCheckEditHighlightTask.TabIndex = 23;
            // 
            // DXCheckEditDisplayCriticalIndex
            // 
            this.tableLayoutPanel4.SetColumnSpan(this.DXCheckEditDisplayCriticalIndex, 2);
            this.DXCheckEditDisplayCriticalIndex.Dock = System.Windows.Forms.DockStyle.Top;
            this.DXCheckEditDisplayCriticalIndex.Location = new System.Drawing.Point(3, 3);
            this.DXCheckEditDisplayCriticalIndex.Name = "DXCheckEditDisplayCriticalIndex";
            this.DXCheckEditDisplayCriticalIndex.Properties.Caption = "Display Critical Index";
            this.DXCheckEditDisplayCriticalIndex.Size = new System.Drawing.Size(278, 20);
            this.DXCheckEditDisplayCriticalIndex.TabIndex = 22;
            // 
            // DXLabelControlReportResultsSimulation
            // 
            this.DXLabelControlReportResultsSimulation.Dock = System.Windows.Forms.DockStyle.Top;
            this.DXLabelControlReportResultsSimulation.Location = new System.Drawing.Point(3, 57);
            this.DXLabelControlReportResultsSimulation.Name = "DXLabelControlReportResultsSimulation";
            this.DXLabelControlReportResultsSimulation.Size = new System.Drawing.Size(150, 13);
            this.DXLabelControlReportResultsSimulation.TabIndex = 26;
            this.DXLabelControlReportResultsSimulation.Text = "Report Results for Simulation #";
            // 
            // PalComboEditSimulationResult
            // 
            this.tableLayoutPanel4.SetColumnSpan(this.PalComboEditSimulationResult, 2);
            this.PalComboEditSimulationResult.Dock = System.Windows.Forms.DockStyle.Top;
            this.PalComboEditSimulationResult.Location = new System.Drawing.Point(198, 57);
            this.PalComboEditSimulationResult.Name = "PalComboEditSimulationResult";
            this.PalComboEditSimulationResult.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PalComboEditSimulationResult.Size = new System.Drawing.Size(155, 20);
            this.PalComboEditSimulationResult.TabIndex = 27;
            // 
            // PalComboEditCriticalIndexLimit
            // 
            this.PalComboEditCriticalIndexLimit.Dock = System.Windows.Forms.DockStyle.Top;
            this.PalComboEditCriticalIndexLimit.Location = new System.Drawing.Point(287, 30);
            this.PalComboEditCriticalIndexLimit.Name = "PalComboEditCriticalIndexLimit";
            this.PalComboEditCriticalIndexLimit.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PalComboEditCriticalIndexLimit.Size = new System.Drawing.Size(66, 20);
            this.PalComboEditCriticalIndexLimit.TabIndex = 24;
            // 
            // PalGroupControlFinishDatesStatistics
            // 
            this.PalGroupControlFinishDatesStatistics.Controls.Add(this.tableLayoutPanel3);
            this.PalGroupControlFinishDatesStatistics.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText;
            this.PalGroupControlFinishDatesStatistics.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalGroupControlFinishDatesStatistics.Location = new System.Drawing.Point(3, 96);
            this.PalGroupControlFinishDatesStatistics.Name = "PalGroupControlFinishDatesStatistics";
            this.PalGroupControlFinishDatesStatistics.Padding = new System.Windows.Forms.Padding(7, 5, 7, 5);
            this.PalGroupControlFinishDatesStatistics.Size = new System.Drawing.Size(374, 87);
            this.PalGroupControlFinishDatesStatistics.TabIndex = 12;
            this.PalGroupControlFinishDatesStatistics.Text = "Finish Dates Statistics";
            // 
            // tableLayoutPanel3
            // 
            this.tableLayoutPanel3.ColumnCount = 2;
            this.tableLayoutPanel3.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 55.55556F));
            this.tableLayoutPanel3.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 44.44444F));
            this.tableLayoutPanel3.Controls.Add(this.DXLabelControlFinishPercentile, 0, 0);
            this.tableLayoutPanel3.Controls.Add(this.DXLabelControlFinishMid, 0, 1);
            this.tableLayoutPanel3.Controls.Add(this.PalEnumFinishMid, 1, 1);
            this.tableLayoutPanel3.Controls.Add(this.PalComboEditFinishPercentile, 1, 0);
            this.tableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel3.Location = new System.Drawing.Point(9, 28);
            this.tableLayoutPanel3.Name = "tableLayoutPanel3";
            this.tableLayoutPanel3.RowCount = 2;
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel3.Size = new System.Drawing.Size(356, 52);
            this.tableLayoutPanel3.TabIndex = 13;
            // 
            // DXLabelControlFinishPercentile
            // 
            this.DXLabelControlFinishPercentile.Location = new System.Drawing.Point(3, 3);
            this.DXLabelControlFinishPercentile.Name = "DXLabelControlFinishPercentile";
            this.DXLabelControlFinishPercentile.Size = new System.Drawing.Size(47, 13);
            this.DXLabelControlFinishPercentile.TabIndex = 14;
            this.DXLabelControlFinishPercentile.Text = "Percentile";
            // 
            // DXLabelControlFinishMid
            // 
            this.DXLabelControlFinishMid.Location = new System.Drawing.Point(3, 29);
            this.DXLabelControlFinishMid.Name = "DXLabelControlFinishMid";
            this.DXLabelControlFinishMid.Size = new System.Drawing.Size(16, 13);
            this.DXLabelControlFinishMid.TabIndex = 17;
            this.DXLabelControlFinishMid.Text = "Mid";
            // 
            // PalEnumFinishMid
            // 
            this.PalEnumFinishMid.Dock = System.Windows.Forms.DockStyle.Top;
            this.PalEnumFinishMid.Location = new System.Drawing.Point(200, 29);
            this.PalEnumFinishMid.Name = "PalEnumFinishMid";
            this.PalEnumFinishMid.Properties.AutoComplete = false;
            this.PalEnumFinishMid.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PalEnumFinishMid.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.PalEnumFinishMid.SelectedEnum = -2147483648;
            this.PalEnumFinishMid.Size = new System.Drawing.Size(153, 20);
            this.PalEnumFinishMid.TabIndex = 18;
            // 
            // PalComboEditFinishPercentile
            // 
            this.PalComboEditFinishPercentile.Dock = System.Windows.Forms.DockStyle.Top;
            this.PalComboEditFinishPercentile.Location = new System.Drawing.Point(200, 3);
            this.PalComboEditFinishPercentile.Name = "PalComboEditFinishPercentile";
            this.PalComboEditFinishPercentile.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PalComboEditFinishPercentile.Size = new System.Drawing.Size(153, 20);
            this.PalComboEditFinishPercentile.TabIndex = 15;
            // 
            // PalGroupControlStartDatesStatistics
            // 
            this.PalGroupControlStartDatesStatistics.Controls.Add(this.tableLayoutPanel2);
            this.PalGroupControlStartDatesStatistics.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText;
            this.PalGroupControlStartDatesStatistics.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalGroupControlStartDatesStatistics.Location = new System.Drawing.Point(3, 3);
            this.PalGroupControlStartDatesStatistics.Name = "PalGroupControlStartDatesStatistics";
            this.PalGroupControlStartDatesStatistics.Padding = new System.Windows.Forms.Padding(7, 5, 7, 5);
            this.PalGroupControlStartDatesStatistics.Size = new System.Drawing.Size(374, 87);
            this.PalGroupControlStartDatesStatistics.TabIndex = 4;
            this.PalGroupControlStartDatesStatistics.Text = "Start Dates Statistics";
            // 
            // tableLayoutPanel2
            // 
            this.tableLayoutPanel2.ColumnCount = 2;
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 55.55556F));
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 44.44444F));
            this.tableLayoutPanel2.Controls.Add(this.DXLabelControlStartPercentile, 0, 0);
            this.tableLayoutPanel2.Controls.Add(this.DXLabelControlStartMid, 0, 1);
            this.tableLayoutPanel2.Controls.Add(this.PalEnumStartMid, 1, 1);
            this.tableLayoutPanel2.Controls.Add(this.PalComboEditStartPercentile, 1, 0);
            this.tableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel2.Location = new System.Drawing.Point(9, 28);
            this.tableLayoutPanel2.Name = "tableLayoutPanel2";
            this.tableLayoutPanel2.RowCount = 2;
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel2.Size = new System.Drawing.Size(356, 52);
            this.tableLayoutPanel2.TabIndex = 5;
            // 
            // DXLabelControlStartPercentile
            // 
            this.DXLabelControlStartPercentile.Location = new System.Drawing.Point(3, 3);
            this.DXLabelControlStartPercentile.Name = "DXLabelControlStartPercentile";
            this.DXLabelControlStartPercentile.Size = new System.Drawing.Size(47, 13);
            this.DXLabelControlStartPercentile.TabIndex = 6;
            this.DXLabelControlStartPercentile.Text = "Percentile";
            // 
            // DXLabelControlStartMid
            // 
            this.DXLabelControlStartMid.Location = new System.Drawing.Point(3, 29);
            this.DXLabelControlStartMid.Name = "DXLabelControlStartMid";
            this.DXLabelControlStartMid.Size = new System.Drawing.Size(16, 13);
            this.DXLabelControlStartMid.TabIndex = 9;
            this.DXLabelControlStartMid.Text = "Mid";
            // 
            // PalEnumStartMid
            // 
            this.PalEnumStartMid.Dock = System.Windows.Forms.DockStyle.Top;
            this.PalEnumStartMid.Location = new System.Drawing.Point(200, 29);
            this.PalEnumStartMid.Name = "PalEnumStartMid";
            this.PalEnumStartMid.Properties.AutoComplete = false;
            this.PalEnumStartMid.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PalEnumStartMid.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.PalEnumStartMid.SelectedEnum = -2147483648;
            this.PalEnumStartMid.Size = new System.Drawing.Size(153, 20);
            this.PalEnumStartMid.TabIndex = 10;
            // 
            // PalComboEditStartPercentile
            // 
            this.PalComboEditStartPercentile.Dock = System.Windows.Forms.DockStyle.Top;
            this.PalComboEditStartPercentile.Location = new System.Drawing.Point(200, 3);
            this.PalComboEditStartPercentile.Name = "PalComboEditStartPercentile";
            this.PalComboEditStartPercentile.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PalComboEditStartPercentile.Size = new System.Drawing.Size(153, 20);
            this.PalComboEditStartPercentile.TabIndex = 7;
            // 
            // DXPanelSeparator3
            // 
            this.DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.DXPanelSeparator3.Dock = System.Windows.Forms.DockStyle.Left;
            this.DXPanelSeparator3.Location = new System.Drawing.Point(24, 0);
            this.DXPanelSeparator3.Name = "DXPanelSeparator3";
            this.DXPanelSeparator3.Size = new System.Drawing.Size(4, 24);
            this.DXPanelSeparator3.TabIndex = 33;
            // 
            // DXDropDownButtonDefaults
            // 
            this.DXDropDownButtonDefaults.Dock = System.Windows.Forms.DockStyle.Left;
            this.DXDropDownButtonDefaults.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show;
            this.DXDropDownButtonDefaults.Location = new System.Drawing.Point(28, 0);
            this.DXDropDownButtonDefaults.Name = "DXDropDownButtonDefaults";
            this.DXDropDownButtonDefaults.Size = new System.Drawing.Size(24, 24);
            this.DXDropDownButtonDefaults.TabIndex = 34;
            // 
            // SRAProbabilisticReportOptionsDialog
            // 
            this.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace;
            this.Appearance.Options.UseBackColor = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(390, 442);
            this.Location = new System.Drawing.Point(0, 0);
            this.Name = "SRAProbabilisticReportOptionsDialog";
            this.Text = "Probabilistic Gantt Report Options";
            this.Controls.SetChildIndex(this.DXPanelRoot, 0);
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelBottom)).EndInit();
            this.DXPanelBottom.ResumeLayout(false);
            this.DXPanelBottom.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelMain)).EndInit();
            this.DXPanelMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelRoot)).EndInit();
            this.DXPanelRoot.ResumeLayout(false);
            this.tableLayoutPanel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.palGroupControlReportPlacement)).EndInit();
            this.palGroupControlReportPlacement.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.PalRadioGroupReportPlacement.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalGroupControlOptions)).EndInit();
            this.PalGroupControlOptions.ResumeLayout(false);
            this.tableLayoutPanel4.ResumeLayout(false);
            this.tableLayoutPanel4.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXCheckEditHighlightTask.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXCheckEditDisplayCriticalIndex.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalComboEditSimulationResult.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalComboEditCriticalIndexLimit.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalGroupControlFinishDatesStatistics)).EndInit();
            this.PalGroupControlFinishDatesStatistics.ResumeLayout(false);
            this.tableLayoutPanel3.ResumeLayout(false);
            this.tableLayoutPanel3.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PalEnumFinishMid.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalComboEditFinishPercentile.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalGroupControlStartDatesStatistics)).EndInit();
            this.PalGroupControlStartDatesStatistics.ResumeLayout(false);
            this.tableLayoutPanel2.ResumeLayout(false);
            this.tableLayoutPanel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PalEnumStartMid.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalComboEditStartPercentile.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelSeparator3)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private Galvator.DT.CoreUI.PalGroupControl palGroupControlReportPlacement;
        private Galvator.DT.CoreUI.PalGroupControl PalGroupControlOptions;
        private Galvator.DT.CoreUI.PalGroupControl PalGroupControlFinishDatesStatistics;
        private Galvator.DT.CoreUI.PalGroupControl PalGroupControlStartDatesStatistics;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel2;
        private DevExpress.XtraEditors.LabelControl DXLabelControlStartPercentile;
        private DevExpress.XtraEditors.LabelControl DXLabelControlStartMid;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel4;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel3;
        private DevExpress.XtraEditors.LabelControl DXLabelControlFinishPercentile;
        private DevExpress.XtraEditors.LabelControl DXLabelControlFinishMid;
        private Galvator.DT.CoreUI.PalEnumCombo PalEnumFinishMid;
        private Galvator.DT.CoreUI.PalComboEdit PalComboEditFinishPercentile;
        private Galvator.DT.CoreUI.PalEnumCombo PalEnumStartMid;
        private Galvator.DT.CoreUI.PalComboEdit PalComboEditStartPercentile;
        private DevExpress.XtraEditors.CheckEdit DXCheckEditHighlightTask;
        private DevExpress.XtraEditors.CheckEdit DXCheckEditDisplayCriticalIndex;
        private DevExpress.XtraEditors.LabelControl DXLabelControlReportResultsSimulation;
        private Galvator.DT.CoreUI.PalComboEdit PalComboEditSimulationResult;
        private Galvator.DT.CoreUI.PalComboEdit PalComboEditCriticalIndexLimit;
        private Galvator.DT.CoreUI.PalRadioGroup PalRadioGroupReportPlacement;
        internal DevExpress.XtraEditors.PanelControl DXPanelSeparator3;
        internal DevExpress.XtraEditors.DropDownButton DXDropDownButtonDefaults;
    }
}
