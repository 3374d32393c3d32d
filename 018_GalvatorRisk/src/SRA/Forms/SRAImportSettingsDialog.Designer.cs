namespace Galvator.Risk.SRA.Forms
{
    partial class SRAImportSettingsDialog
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
            this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.PalGroupControlDestination = new Galvator.DT.CoreUI.PalGroupControl();
            this.TLPanelPlacement = new System.Windows.Forms.TableLayoutPanel();
            this.DXCheckPerformAuditScan = new DevExpress.XtraEditors.CheckEdit();
            this.DXLabelApplicationType = new DevExpress.XtraEditors.LabelControl();
            this.DXComboSchedulePlacement = new DevExpress.XtraEditors.ComboBoxEdit();
            this.DXLabelFile = new DevExpress.XtraEditors.LabelControl();
            this.PalScheduleSelector = new Galvator.DT.CoreUI.PalFileSelector();
            this.DXDropDownButtonSettings = new DevExpress.XtraEditors.DropDownButton();
            this.DXPanelSeparator3 = new DevExpress.XtraEditors.PanelControl();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelBottom)).BeginInit();
            this.DXPanelBottom.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelMain)).BeginInit();
            this.DXPanelMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelRoot)).BeginInit();
            this.DXPanelRoot.SuspendLayout();
            this.TableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PalGroupControlDestination)).BeginInit();
            this.PalGroupControlDestination.SuspendLayout();
            this.TLPanelPlacement.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXCheckPerformAuditScan.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXComboSchedulePlacement.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelSeparator3)).BeginInit();
            this.SuspendLayout();
            // 
            // DXPanelBottom
            // 
            this.DXPanelBottom.Controls.Add(this.DXDropDownButtonSettings);
            this.DXPanelBottom.Controls.Add(this.DXPanelSeparator3);
            this.DXPanelBottom.Location = new System.Drawing.Point(5, 159);
            this.DXPanelBottom.Margin = new System.Windows.Forms.Padding(6);
            this.DXPanelBottom.Size = new System.Drawing.Size(488, 24);
            this.DXPanelBottom.TabIndex = 12;
            this.DXPanelBottom.Controls.SetChildIndex(this.DXPanelSeparator3, 0);
            this.DXPanelBottom.Controls.SetChildIndex(this.DXDropDownButtonSettings, 0);
            // 
            // DXPanelMain
            // 
            this.DXPanelMain.Controls.Add(this.TableLayoutPanel1);
            this.DXPanelMain.Margin = new System.Windows.Forms.Padding(6);
            this.DXPanelMain.Size = new System.Drawing.Size(488, 149);
            // 
            // DXPanelRoot
            // 
            this.DXPanelRoot.Margin = new System.Windows.Forms.Padding(12);
            this.DXPanelRoot.Size = new System.Drawing.Size(498, 188);
            // 
            // TableLayoutPanel1
            // 
            this.TableLayoutPanel1.AutoSize = true;
            this.TableLayoutPanel1.ColumnCount = 2;
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.TableLayoutPanel1.Controls.Add(this.PalGroupControlDestination, 0, 2);
            this.TableLayoutPanel1.Controls.Add(this.DXLabelFile, 0, 0);
            this.TableLayoutPanel1.Controls.Add(this.PalScheduleSelector, 1, 0);
            this.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TableLayoutPanel1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            this.TableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 3;
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10F));
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.TableLayoutPanel1.Size = new System.Drawing.Size(488, 149);
            this.TableLayoutPanel1.TabIndex = 3;
            // 
            // PalGroupControlDestination
            // 
            this.PalGroupControlDestination.AutoSize = true;
            this.PalGroupControlDestination.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.TableLayoutPanel1.SetColumnSpan(this.PalGroupControlDestination, 2);
            this.PalGroupControlDestination.Controls.Add(this.TLPanelPlacement);
            this.PalGroupControlDestination.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText;
            this.PalGroupControlDestination.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalGroupControlDestination.Location = new System.Drawing.Point(0, 46);
            this.PalGroupControlDestination.Margin = new System.Windows.Forms.Padding(0, 10, 0, 0);
            this.PalGroupControlDestination.Name = "PalGroupControlDestination";
            this.PalGroupControlDestination.Padding = new System.Windows.Forms.Padding(7, 5, 7, 5);
            this.PalGroupControlDestination.Size = new System.Drawing.Size(488, 103);
            this.PalGroupControlDestination.TabIndex = 6;
            this.PalGroupControlDestination.Text = "Options";
            // 
            // TLPanelPlacement
            // 
            this.TLPanelPlacement.ColumnCount = 2;
            this.TLPanelPlacement.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TLPanelPlacement.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TLPanelPlacement.Controls.Add(this.DXCheckPerformAuditScan, 0, 0);
            this.TLPanelPlacement.Controls.Add(this.DXLabelApplicationType, 0, 1);
            this.TLPanelPlacement.Controls.Add(this.DXComboSchedulePlacement, 1, 1);
            this.TLPanelPlacement.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TLPanelPlacement.Location = new System.Drawing.Point(9, 28);
            this.TLPanelPlacement.Name = "TLPanelPlacement";
            this.TLPanelPlacement.RowCount = 3;
            this.TLPanelPlacement.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPanelPlacement.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPanelPlacement.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPanelPlacement.Size = new System.Drawing.Size(470, 68);
            this.TLPanelPlacement.TabIndex = 7;
            // 
            // DXCheckPerformAuditScan
            // 
            this.DXCheckPerformAuditScan.Dock = System.Windows.Forms.DockStyle.Fill;
            this.DXCheckPerformAuditScan.Location = new System.Drawing.Point(3, 3);
            this.DXCheckPerformAuditScan.Name = "DXCheckPerformAuditScan";
            this.DXCheckPerformAuditScan.Properties.Caption = "&Run Schedule Audit";
            this.DXCheckPerformAuditScan.Size = new System.Drawing.Size(229, 20);
            this.DXCheckPerformAuditScan.TabIndex = 8;
            this.DXCheckPerformAuditScan.CheckedChanged += new System.EventHandler(this.DXCheckPerformAuditScan_CheckedChanged);
            // 
            // DXLabelApplicationType
            // 
            this.DXLabelApplicationType.Dock = System.Windows.Forms.DockStyle.Fill;
            this.DXLabelApplicationType.Location = new System.Drawing.Point(3, 31);
            this.DXLabelApplicationType.Margin = new System.Windows.Forms.Padding(3, 5, 0, 0);
            this.DXLabelApplicationType.Name = "DXLabelApplicationType";
            this.DXLabelApplicationType.Size = new System.Drawing.Size(232, 21);
            this.DXLabelApplicationType.TabIndex = 9;
            this.DXLabelApplicationType.Text = "&Create Schedule Model in";
            // 
            // DXComboSchedulePlacement
            // 
            this.DXComboSchedulePlacement.Dock = System.Windows.Forms.DockStyle.Fill;
            this.DXComboSchedulePlacement.Location = new System.Drawing.Point(238, 29);
            this.DXComboSchedulePlacement.Margin = new System.Windows.Forms.Padding(3, 3, 0, 3);
            this.DXComboSchedulePlacement.Name = "DXComboSchedulePlacement";
            this.DXComboSchedulePlacement.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.DXComboSchedulePlacement.Size = new System.Drawing.Size(232, 20);
            this.DXComboSchedulePlacement.TabIndex = 10;
            // 
            // DXLabelFile
            // 
            this.DXLabelFile.Dock = System.Windows.Forms.DockStyle.Fill;
            this.DXLabelFile.Location = new System.Drawing.Point(3, 3);
            this.DXLabelFile.Name = "DXLabelFile";
            this.DXLabelFile.Size = new System.Drawing.Size(62, 20);
            this.DXLabelFile.TabIndex = 4;
            this.DXLabelFile.Text = "&Schedule File";
            // 
            // PalScheduleSelector
            // 
            this.PalScheduleSelector.AutoSize = true;
            this.PalScheduleSelector.ButtonCaption = "&Browse";
            this.PalScheduleSelector.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalScheduleSelector.Location = new System.Drawing.Point(71, 3);
            this.PalScheduleSelector.Name = "PalScheduleSelector";
            this.PalScheduleSelector.Size = new System.Drawing.Size(414, 20);
            this.PalScheduleSelector.TabIndex = 5;
            this.PalScheduleSelector.TextChanged += new System.EventHandler(this.PalScheduleSelector_TextChanged);
            // 
            // DXDropDownButtonSettings
            // 
            this.DXDropDownButtonSettings.Dock = System.Windows.Forms.DockStyle.Left;
            this.DXDropDownButtonSettings.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show;
            this.DXDropDownButtonSettings.Location = new System.Drawing.Point(28, 0);
            this.DXDropDownButtonSettings.Name = "DXDropDownButtonSettings";
            this.DXDropDownButtonSettings.Size = new System.Drawing.Size(24, 24);
            this.DXDropDownButtonSettings.TabIndex = 15;
            this.DXDropDownButtonSettings.ShowDropDownControl += new DevExpress.XtraEditors.ShowDropDownControlEventHandler(this.DXDropDownButtonSettings_ShowDropDownControl);
            // 
            // DXPanelSeparator3
            // 
            this.DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.DXPanelSeparator3.Dock = System.Windows.Forms.DockStyle.Left;
            this.DXPanelSeparator3.Location = new System.Drawing.Point(24, 0);
            this.DXPanelSeparator3.Name = "DXPanelSeparator3";
            this.DXPanelSeparator3.Size = new System.Drawing.Size(4, 24);
            this.DXPanelSeparator3.TabIndex = 14;
            // 
            // SRAImportSettingsDialog
            // 
            this.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace;
            this.Appearance.Options.UseBackColor = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(498, 188);
            this.Location = new System.Drawing.Point(0, 0);
            this.Margin = new System.Windows.Forms.Padding(12);
            this.Name = "SRAImportSettingsDialog";
            this.Text = "File Selection Dialog";
            this.Controls.SetChildIndex(this.DXPanelRoot, 0);
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelBottom)).EndInit();
            this.DXPanelBottom.ResumeLayout(false);
            this.DXPanelBottom.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelMain)).EndInit();
            this.DXPanelMain.ResumeLayout(false);
            this.DXPanelMain.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelRoot)).EndInit();
            this.DXPanelRoot.ResumeLayout(false);
            this.TableLayoutPanel1.ResumeLayout(false);
            this.TableLayoutPanel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PalGroupControlDestination)).EndInit();
            this.PalGroupControlDestination.ResumeLayout(false);
            this.TLPanelPlacement.ResumeLayout(false);
            this.TLPanelPlacement.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXCheckPerformAuditScan.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXComboSchedulePlacement.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelSeparator3)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel1;
        private DevExpress.XtraEditors.LabelControl DXLabelFile;
        internal DevExpress.XtraEditors.DropDownButton DXDropDownButtonSettings;
        internal DevExpress.XtraEditors.PanelControl DXPanelSeparator3;
        internal Galvator.DT.CoreUI.PalGroupControl PalGroupControlDestination;
        internal System.Windows.Forms.TableLayoutPanel TLPanelPlacement;
        internal DevExpress.XtraEditors.CheckEdit DXCheckPerformAuditScan;
        internal DevExpress.XtraEditors.LabelControl DXLabelApplicationType;
        internal DevExpress.XtraEditors.ComboBoxEdit DXComboSchedulePlacement;
        private DT.CoreUI.PalFileSelector PalScheduleSelector;
    }
}
