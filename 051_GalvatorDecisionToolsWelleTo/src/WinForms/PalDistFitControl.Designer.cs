using System.ComponentModel;
using System.Windows.Forms;

namespace Galvator.DecisionTools.WelleTo.WinForms
{
    /// <summary>
    /// Displays fitting results for a given set of data and allows the user to
    /// save those results to the worksheet, and optionally view certain
    /// graphs such as the probability density curve (PDF) for PP and QQ
    /// plots.
    /// </summary>
    partial class PalDistFitControl
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private IContainer components = null;

        private System.Windows.Forms.Label lblRankBy;
        private System.Windows.Forms.ComboBox cboFitStatisticType;
        private System.Windows.Forms.TableLayoutPanel tlpMainPanel;
        private Galvator.DT.Graphing.GraphControl pgcGraphControl;
        private System.Windows.Forms.TableLayoutPanel tlpSettings;
        private System.Windows.Forms.DataGridView dgvFitResults;
        private System.Windows.Forms.DataGridViewCheckBoxColumn Selection;
        private System.Windows.Forms.DataGridViewTextBoxColumn Fit;
        private System.Windows.Forms.DataGridViewTextBoxColumn Value;
        private System.Windows.Forms.ToolStrip tsMenu;
        private System.Windows.Forms.ToolStripButton btnHelp;
        private System.Windows.Forms.ToolStripDropDownButton menuEditExport;
        private System.Windows.Forms.ToolStripMenuItem copyGraphToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem printGraphToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem saveImageFileToolStripMenuItem;
        private System.Windows.Forms.ToolStripButton btnGraphOptions;
        private System.Windows.Forms.ToolStripSeparator tsSeparator1;
        private System.Windows.Forms.ToolStripDropDownButton menuDistributionType;
        private System.Windows.Forms.ToolStripMenuItem automaticToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripMenuItem probabilityDensityToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem relativeFrequencyToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem discreteProbabilityToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripMenuItem cumulativeAscendingToolStripMenuItem1;
        private System.Windows.Forms.ToolStripMenuItem cumulativeDescendingToolStripMenuItem1;
        private System.Windows.Forms.ToolStripButton btnPPPlot;
        private System.Windows.Forms.ToolStripButton btnQQPlot;
        private System.Windows.Forms.ToolStripButton btnClose;
        private System.Windows.Forms.ToolStripMenuItem chartInExcelToolStripMenuItem;
        private System.Windows.Forms.ToolStripButton btnWriteToCell;
        private System.Windows.Forms.ToolStripButton btnBack;

        #region Form/Designer generated Methods

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PalDistFitControl));
            this.lblRankBy = new System.Windows.Forms.Label();
            this.cboFitStatisticType = new System.Windows.Forms.ComboBox();
            this.tlpMainPanel = new System.Windows.Forms.TableLayoutPanel();
            this.tsMenu = new System.Windows.Forms.ToolStrip();
            this.btnHelp = new System.Windows.Forms.ToolStripButton();
            this.menuEditExport = new System.Windows.Forms.ToolStripDropDownButton();
            this.chartInExcelToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.copyGraphToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.printGraphToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.saveImageFileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.btnGraphOptions = new System.Windows.Forms.ToolStripButton();
            this.tsSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.menuDistributionType = new System.Windows.Forms.ToolStripDropDownButton();
            this.automaticToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.probabilityDensityToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.relativeFrequencyToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.discreteProbabilityToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.cumulativeAscendingToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
            this.cumulativeDescendingToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
            this.btnPPPlot = new System.Windows.Forms.ToolStripButton();
            this.btnQQPlot = new System.Windows.Forms.ToolStripButton();
            this.btnClose = new System.Windows.Forms.ToolStripButton();
            this.btnWriteToCell = new System.Windows.Forms.ToolStripButton();
            this.btnBack = new System.Windows.Forms.ToolStripButton();
            this.pgcGraphControl = new Galvator.DT.Graphing.GraphControl();
            this.tlpSettings = new System.Windows.Forms.TableLayoutPanel();
            this.dgvFitResults = new System.Windows.Forms.DataGridView();
            this.Selection = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.Fit = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Value = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tlpMainPanel.SuspendLayout();
            this.tsMenu.SuspendLayout();
            this.tlpSettings.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvFitResults)).BeginInit();
            this.SuspendLayout();
            // 
            // lblRankBy
            // 
            this.lblRankBy.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right))));
            this.lblRankBy.AutoSize = true;
            this.lblRankBy.Location = new System.Drawing.Point(2, 5);
            this.lblRankBy.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.lblRankBy.Name = "lblRankBy";
            this.lblRankBy.Size = new System.Drawing.Size(92, 13);
            this.lblRankBy.TabIndex = 2;
            this.lblRankBy.Text = "Rank By";
            this.lblRankBy.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cboFitStatisticType
            // 
            this.cboFitStatisticType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboFitStatisticType.FormattingEnabled = true;
            this.cboFitStatisticType.Location = new System.Drawing.Point(98, 2);
            this.cboFitStatisticType.Margin = new System.Windows.Forms.Padding(2);
            this.cboFitStatisticType.Name = "cboFitStatisticType";
            this.cboFitStatisticType.Size = new System.Drawing.Size(92, 21);
            this.cboFitStatisticType.TabIndex = 3;
            // 
            // tlpMainPanel
            // 
            this.tlpMainPanel.ColumnCount = 2;
            this.tlpMainPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tlpMainPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tlpMainPanel.Controls.Add(this.tsMenu, 0, 1);
            this.tlpMainPanel.Controls.Add(this.pgcGraphControl, 1, 0);
            this.tlpMainPanel.Controls.Add(this.tlpSettings, 0, 0);
            this.tlpMainPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tlpMainPanel.Location = new System.Drawing.Point(0, 0);
            this.tlpMainPanel.Margin = new System.Windows.Forms.Padding(2);
            this.tlpMainPanel.Name = "tlpMainPanel";
            this.tlpMainPanel.RowCount = 2;
            this.tlpMainPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tlpMainPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26F));
            this.tlpMainPanel.Size = new System.Drawing.Size(800, 600);
            this.tlpMainPanel.TabIndex = 0;
            // 
            // tsMenu
            // 
            this.tsMenu.CanOverflow = false;
            this.tlpMainPanel.SetColumnSpan(this.tsMenu, 2);
            this.tsMenu.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tsMenu.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnHelp,
            this.menuEditExport,
            this.btnGraphOptions,
            this.tsSeparator1,
            this.menuDistributionType,
            this.btnPPPlot,
            this.btnQQPlot,
            this.btnClose,
            this.btnWriteToCell,
            this.btnBack});
            this.tsMenu.Location = new System.Drawing.Point(0, 574);
            this.tsMenu.Name = "tsMenu";
            this.tsMenu.Size = new System.Drawing.Size(800, 26);
            this.tsMenu.Stretch = true;
            this.tsMenu.TabIndex = 3;
            this.tsMenu.Text = "toolStrip1";
            // 
            // btnHelp
            // 
            this.btnHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
            this.btnHelp.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(23, 23);
            this.btnHelp.Text = "btnHelp";
            // 
            // menuEditExport
            // 
            this.menuEditExport.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.menuEditExport.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.chartInExcelToolStripMenuItem,
            this.copyGraphToolStripMenuItem,
            this.printGraphToolStripMenuItem,
            this.saveImageFileToolStripMenuItem});
            this.menuEditExport.Image = ((System.Drawing.Image)(resources.GetObject("menuEditExport.Image")));
            this.menuEditExport.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.menuEditExport.Name = "menuEditExport";
            this.menuEditExport.Size = new System.Drawing.Size(29, 23);
            this.menuEditExport.Text = "toolStripDropDownButton1";
            // 
            // chartInExcelToolStripMenuItem
            // 
            this.chartInExcelToolStripMenuItem.Name = "chartInExcelToolStripMenuItem";
            this.chartInExcelToolStripMenuItem.Size = new System.Drawing.Size(155, 22);
            this.chartInExcelToolStripMenuItem.Text = "Chart in Excel";
            // 
            // copyGraphToolStripMenuItem
            // 
            this.copyGraphToolStripMenuItem.Name = "copyGraphToolStripMenuItem";
            this.copyGraphToolStripMenuItem.Size = new System.Drawing.Size(155, 22);
            this.copyGraphToolStripMenuItem.Text = "Copy Graph";
            this.copyGraphToolStripMenuItem.Click += new System.EventHandler(this.copyGraphToolStripMenuItem_Click);
            // 
            // printGraphToolStripMenuItem
            // 
            this.printGraphToolStripMenuItem.Name = "printGraphToolStripMenuItem";
            this.printGraphToolStripMenuItem.Size = new System.Drawing.Size(155, 22);
            this.printGraphToolStripMenuItem.Text = "Print Graph";
            this.printGraphToolStripMenuItem.Click += new System.EventHandler(this.printGraphToolStripMenuItem_Click);
            // 
            // saveImageFileToolStripMenuItem
            // 
            this.saveImageFileToolStripMenuItem.Name = "saveImageFileToolStripMenuItem";
            this.saveImageFileToolStripMenuItem.Size = new System.Drawing.Size(155, 22);
            this.saveImageFileToolStripMenuItem.Text = "Save Image File";
            this.saveImageFileToolStripMenuItem.Click += new System.EventHandler(this.saveImageFileToolStripMenuItem_Click);
            // 
            // btnGraphOptions
            // 
            this.btnGraphOptions.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnGraphOptions.Image = ((System.Drawing.Image)(resources.GetObject("btnGraphOptions.Image")));
            this.btnGraphOptions.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnGraphOptions.Name = "btnGraphOptions";
            this.btnGraphOptions.Size = new System.Drawing.Size(23, 23);
            this.btnGraphOptions.Text = "btnGraphOptions";
            this.btnGraphOptions.Click += new System.EventHandler(this.btnGraphOptions_Click);
            // 
            // tsSeparator1
            // 
            this.tsSeparator1.Name = "tsSeparator1";
            this.tsSeparator1.Size = new System.Drawing.Size(6, 26);
            // 
            // menuDistributionType
            // 
            this.menuDistributionType.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.menuDistributionType.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.automaticToolStripMenuItem,
            this.toolStripSeparator1,
            this.probabilityDensityToolStripMenuItem,
            this.relativeFrequencyToolStripMenuItem,
            this.discreteProbabilityToolStripMenuItem,
            this.toolStripSeparator2,
            this.cumulativeAscendingToolStripMenuItem1,
            this.cumulativeDescendingToolStripMenuItem1});
            this.menuDistributionType.Image = ((System.Drawing.Image)(resources.GetObject("menuDistributionType.Image")));
            this.menuDistributionType.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.menuDistributionType.Name = "menuDistributionType";
            this.menuDistributionType.Size = new System.Drawing.Size(29, 23);
            this.menuDistributionType.Text = "menuDistributionType";
            this.menuDistributionType.Click += new System.EventHandler(this.menuDistributionType_Click);
            // 
            // automaticToolStripMenuItem
            // 
            this.automaticToolStripMenuItem.Name = "automaticToolStripMenuItem";
            this.automaticToolStripMenuItem.Size = new System.Drawing.Size(200, 22);
            this.automaticToolStripMenuItem.Text = "Automatic";
            this.automaticToolStripMenuItem.Click += new System.EventHandler(this.automaticToolStripMenuItem_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(197, 6);
            // 
            // probabilityDensityToolStripMenuItem
            // 
            this.probabilityDensityToolStripMenuItem.Name = "probabilityDensityToolStripMenuItem";
            this.probabilityDensityToolStripMenuItem.Size = new System.Drawing.Size(200, 22);
            this.probabilityDensityToolStripMenuItem.Text = "Probability Density";
            this.probabilityDensityToolStripMenuItem.Click += new System.EventHandler(this.probabilityDensityToolStripMenuItem_Click);
            // 
            // relativeFrequencyToolStripMenuItem
            // 
            this.relativeFrequencyToolStripMenuItem.Name = "relativeFrequencyToolStripMenuItem";
            this.relativeFrequencyToolStripMenuItem.Size = new System.Drawing.Size(200, 22);
            this.relativeFrequencyToolStripMenuItem.Text = "Relative Frequency";
            this.relativeFrequencyToolStripMenuItem.Click += new System.EventHandler(this.relativeFrequencyToolStripMenuItem_Click);
            // 
            // discreteProbabilityToolStripMenuItem
            // 
            this.discreteProbabilityToolStripMenuItem.Name = "discreteProbabilityToolStripMenuItem";
            this.discreteProbabilityToolStripMenuItem.Size = new System.Drawing.Size(200, 22);
            this.discreteProbabilityToolStripMenuItem.Text = "Discrete Probability";
            this.discreteProbabilityToolStripMenuItem.Click += new System.EventHandler(this.discreteProbabilityToolStripMenuItem_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(197, 6);
            // 
            // cumulativeAscendingToolStripMenuItem1
            // 
            this.cumulativeAscendingToolStripMenuItem1.Name = "cumulativeAscendingToolStripMenuItem1";
            this.cumulativeAscendingToolStripMenuItem1.Size = new System.Drawing.Size(200, 22);
            this.cumulativeAscendingToolStripMenuItem1.Text = "Cumulative Ascending";
            this.cumulativeAscendingToolStripMenuItem1.Click += new System.EventHandler(this.cumulativeAscendingToolStripMenuItem_Click);
            // 
            // cumulativeDescendingToolStripMenuItem1
            // 
            this.cumulativeDescendingToolStripMenuItem1.Name = "cumulativeDescendingToolStripMenuItem1";
            this.cumulativeDescendingToolStripMenuItem1.Size = new System.Drawing.Size(200, 22);
            this.cumulativeDescendingToolStripMenuItem1.Text = "Cumulative Descending";
            this.cumulativeDescendingToolStripMenuItem1.Click += new System.EventHandler(this.cumulativeDescendingToolStripMenuItem_Click);
            // 
            // btnPPPlot
            // 
            this.btnPPPlot.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnPPPlot.Image = ((System.Drawing.Image)(resources.GetObject("btnPPPlot.Image")));
            this.btnPPPlot.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnPPPlot.Name = "btnPPPlot";
            this.btnPPPlot.Size = new System.Drawing.Size(23, 23);
            this.btnPPPlot.Text = "btnSummaryTrend";
            this.btnPPPlot.Click += new System.EventHandler(this.btnPPPlot_Click);
            // 
            // btnQQPlot
            // 
            this.btnQQPlot.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnQQPlot.Image = ((System.Drawing.Image)(resources.GetObject("btnQQPlot.Image")));
            this.btnQQPlot.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnQQPlot.Name = "btnQQPlot";
            this.btnQQPlot.Size = new System.Drawing.Size(23, 23);
            this.btnQQPlot.Text = "btnSummaryBoxPlot";
            this.btnQQPlot.Click += new System.EventHandler(this.btnQQPlot_Click);
            // 
            // btnClose
            // 
            this.btnClose.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.btnClose.Checked = true;
            this.btnClose.CheckState = System.Windows.Forms.CheckState.Checked;
            this.btnClose.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.btnClose.Image = ((System.Drawing.Image)(resources.GetObject("btnClose.Image")));
            this.btnClose.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new System.Drawing.Size(40, 23);
            this.btnClose.Text = "Close";
            // 
            // btnWriteToCell
            // 
            this.btnWriteToCell.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.btnWriteToCell.Checked = true;
            this.btnWriteToCell.CheckState = System.Windows.Forms.CheckState.Checked;
            this.btnWriteToCell.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.btnWriteToCell.Image = ((System.Drawing.Image)(resources.GetObject("btnWriteToCell.Image")));
            this.btnWriteToCell.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnWriteToCell.Name = "btnWriteToCell";
            this.btnWriteToCell.Size = new System.Drawing.Size(76, 23);
            this.btnWriteToCell.Text = "Write to Cell";
            // 
            // btnBack
            // 
            this.btnBack.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.btnBack.Checked = true;
            this.btnBack.CheckState = System.Windows.Forms.CheckState.Checked;
            this.btnBack.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.btnBack.Image = ((System.Drawing.Image)(resources.GetObject("btnBack.Image")));
            this.btnBack.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnBack.Name = "btnBack";
            this.btnBack.Size = new System.Drawing.Size(36, 23);
            this.btnBack.Text = "Back";
            // 
            // pgcGraphControl
            // 
            this.pgcGraphControl.BackColor = System.Drawing.Color.White;
            this.pgcGraphControl.ChartInExcelEnabled = false;
            this.pgcGraphControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pgcGraphControl.Graph = null;
            this.pgcGraphControl.HelpFilePath = null;
            this.pgcGraphControl.InfoPanelEnabled = true;
            this.pgcGraphControl.Location = new System.Drawing.Point(196, 0);
            this.pgcGraphControl.Margin = new System.Windows.Forms.Padding(0);
            this.pgcGraphControl.Name = "pgcGraphControl";
            this.pgcGraphControl.Redraw = true;
            this.pgcGraphControl.RightClickEnabled = true;
            this.pgcGraphControl.Size = new System.Drawing.Size(604, 574);
            this.pgcGraphControl.TabIndex = 2;
            // 
            // tlpSettings
            // 
            this.tlpSettings.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.tlpSettings.ColumnCount = 2;
            this.tlpSettings.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tlpSettings.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tlpSettings.Controls.Add(this.lblRankBy, 0, 0);
            this.tlpSettings.Controls.Add(this.cboFitStatisticType, 1, 0);
            this.tlpSettings.Controls.Add(this.dgvFitResults, 0, 1);
            this.tlpSettings.Location = new System.Drawing.Point(2, 2);
            this.tlpSettings.Margin = new System.Windows.Forms.Padding(2);
            this.tlpSettings.Name = "tlpSettings";
            this.tlpSettings.RowCount = 2;
            this.tlpSettings.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24F));
            this.tlpSettings.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpSettings.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tlpSettings.Size = new System.Drawing.Size(192, 570);
            this.tlpSettings.TabIndex = 1;
            // 
            // dgvFitResults
            // 
            this.dgvFitResults.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.Selection,
            this.Fit,
            this.Value});
            this.tlpSettings.SetColumnSpan(this.dgvFitResults, 2);
            this.dgvFitResults.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvFitResults.Location = new System.Drawing.Point(2, 26);
            this.dgvFitResults.Margin = new System.Windows.Forms.Padding(2);
            this.dgvFitResults.Name = "dgvFitResults";
            this.dgvFitResults.RowTemplate.Height = 24;
            this.dgvFitResults.Size = new System.Drawing.Size(188, 542);
            this.dgvFitResults.TabIndex = 4;
            // 
            // Selection
            // 
            this.Selection.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells;
            this.Selection.HeaderText = "";
            this.Selection.Name = "Selection";
            this.Selection.Width = 21;
            // 
            // Fit
            // 
            this.Fit.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.Fit.HeaderText = "Fit";
            this.Fit.Name = "Fit";
            this.Fit.ReadOnly = true;
            // 
            // Value
            // 
            this.Value.HeaderText = "Value";
            this.Value.Name = "Value";
            this.Value.ReadOnly = true;
            this.Value.Width = 80;
            // 
            // PalDistFitControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tlpMainPanel);
            this.Margin = new System.Windows.Forms.Padding(2);
            this.Name = "PalDistFitControl";
            this.Size = new System.Drawing.Size(800, 600);
            this.tlpMainPanel.ResumeLayout(false);
            this.tlpMainPanel.PerformLayout();
            this.tsMenu.ResumeLayout(false);
            this.tsMenu.PerformLayout();
            this.tlpSettings.ResumeLayout(false);
            this.tlpSettings.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvFitResults)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

    }
}
