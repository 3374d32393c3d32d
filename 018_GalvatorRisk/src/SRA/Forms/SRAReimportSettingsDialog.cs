/*
 * Lets the user edit reimport settings: a schedule file path and two checkboxes. SetDialogState
 * copies an SRAImportSettings into the controls, and GetDialogState copies them back and adds the
 * context language. Clicking OK closes the dialog only when the file selector validates against
 * the context. Each time the settings drop-down opens, it rebuilds its menu with one item, which
 * raises DisplayScheduleSettingsDialog for the owner to handle.
 */
#region "Using directives"

using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using DevExpress.Utils.Menu;
using DevExpress.XtraEditors;

using Galvator.DT.Core;
using Galvator.DT.CoreUI;
using Galvator.DT.Xml;
using Galvator.Risk.Main;

#endregion

namespace Galvator.Risk.SRA.Forms
{
	internal class SRAReimportSettingsDialog : SRABaseDialog, ISRAReimportSettingsDialog
	{
		#region "Member variables"

		/// <summary>
		/// Set while the dialog writes control values itself, so UpdateDialog returns at once
		/// instead of reacting to those changes.
		/// </summary>
		private bool m_PreventEvents = false;

		#endregion

		#region "Construction/destruction routines"

		/// <summary>
		/// Localizes captions after InitializeComponent, because the designer code assigns fixed
		/// texts that would otherwise overwrite them. The file selector's button caption, dialog
		/// title and filter are replaced the same way.
		/// </summary>
		internal SRAReimportSettingsDialog(RiskContext p_Context) : base(p_Context)
		{
			this.InitializeComponent();

			this.Localizer.SetWindowCaption();			
			this.Localizer.SetControlText(DXLabelFile);
			this.Localizer.SetControlText(DXCheckPerformAuditScan);
			this.Localizer.SetControlText(DXCheckReviewModelChanges);
			this.Localizer.SetControlText(PalGroupControlDestination);
			this.Localizer.SetControlText(PalScheduleSelector);
			
			this.InitializeStandardDropDownButton(DXDropDownButtonSettings, StandardDropDownButton.Settings);

			PalScheduleSelector.ButtonCaption = this.Localizer.MiscText("BrowseButton");
			PalScheduleSelector.FileDialogTitle = this.Localizer.MiscText("OpenFileDialogTitle");
			PalScheduleSelector.FileFilter = this.Localizer.MiscText("FileFilter");
		}

		#endregion

		public void UpdateDialog()
		{
			// Re-entry guard: a call made while the flag is set, such as one caused by a checkbox
			// change during SetDialogState, returns without doing anything.
			if (m_PreventEvents) return;

			try
			{
				m_PreventEvents = true;

			}
			finally
			{
				m_PreventEvents = false;
			}
		}

		private bool Validate()
		{
			if (!PalScheduleSelector.Validate(this.Context))
				return false;

			return true;
		}

		/// <summary>
		/// The flag is cleared in finally before UpdateDialog runs, so UpdateDialog does not see it
		/// set and return early. This also runs if assigning a setting throws, before the exception
		/// propagates.
		/// </summary>
		public void SetDialogState(SRAImportSettings p_ImportSettings)
		{
			try
			{
				m_PreventEvents = true;
				PalScheduleSelector.Text = p_ImportSettings.FileLocation;
				DXCheckPerformAuditScan.Checked = p_ImportSettings.PerformAuditScan;
				DXCheckReviewModelChanges.Checked = p_ImportSettings.ReviewModelChanges;

			}
			finally
			{
				m_PreventEvents = false;
                UpdateDialog();
			}
		}

		/// <summary>
		/// Overwrites the file location, both checkbox flags and the language on the caller's
		/// settings. Language comes from the context, not from any control.
		/// </summary>
		public void GetDialogState(ref SRAImportSettings p_ImportSettings)
		{
			p_ImportSettings.FileLocation = PalScheduleSelector.Text;
			p_ImportSettings.PerformAuditScan = DXCheckPerformAuditScan.Checked;
			p_ImportSettings.ReviewModelChanges = DXCheckReviewModelChanges.Checked;
            p_ImportSettings.Language = Context.Language;
        }

		#region "Event handling routines"

		public event EventHandler DisplayScheduleSettingsDialog;

		protected override void OnHelpClick(object sender, EventArgs e)
		{
			Context.DisplayHelp(HelpContext.SRA_ReImportSettingsDialog);
		}

		/// <summary>
		/// A result of None keeps the dialog open so the user can correct the file; OK closes it.
		/// </summary>
		protected override void OnOKClick(object sender, System.EventArgs e)
		{
			this.DialogResult = (Validate() ? DialogResult.OK : DialogResult.None);
		}

        private void ScheduleSettings_Click(object sender, EventArgs e)
        {
            // With no subscriber, the null-conditional invoke makes the click do nothing.
            DisplayScheduleSettingsDialog?.Invoke(sender, e);
        }

        private void DXCheckPerformAuditScan_CheckedChanged(object sender, EventArgs e)
        {
            UpdateDialog();
        }

        /// <summary>
        /// The drop-down control must be a DXPopupMenu, or the cast throws. Clearing the items
        /// first stops a duplicate Schedule Settings entry being added on every opening.
        /// </summary>
        private void DXDropDownButtonSettings_ShowDropDownControl(object sender, ShowDropDownControlEventArgs e)
        {
            DropDownButton ddb = (DropDownButton)sender;

            DXPopupMenu dxSubMenuItem = (DXPopupMenu)ddb.DropDownControl;

			dxSubMenuItem.Items.Clear();

			DXPopupMenuUtil.AddMenuItem(dxSubMenuItem, this.Localizer.MenuItemText(ddb, "ScheduleSettings"), ScheduleSettings_Click, true, false);
        }

        #endregion

        #region "Component Designer generated code"

        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
        {
            this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.PalGroupControlDestination = new Galvator.DT.CoreUI.PalGroupControl();
            this.TLPanelPlacement = new System.Windows.Forms.TableLayoutPanel();
            this.DXCheckReviewModelChanges = new DevExpress.XtraEditors.CheckEdit();
            this.DXCheckPerformAuditScan = new DevExpress.XtraEditors.CheckEdit();
            this.DXLabelFile = new DevExpress.XtraEditors.LabelControl();
            this.DXDropDownButtonSettings = new DevExpress.XtraEditors.DropDownButton();
            this.DXPanelSeparator3 = new DevExpress.XtraEditors.PanelControl();
            this.PalScheduleSelector = new Galvator.DT.CoreUI.PalFileSelector();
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
            ((System.ComponentModel.ISupportInitialize)(this.DXCheckReviewModelChanges.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXCheckPerformAuditScan.Properties)).BeginInit();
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
            this.DXPanelBottom.TabIndex = 10;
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
            this.TableLayoutPanel1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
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
            this.TLPanelPlacement.Controls.Add(this.DXCheckReviewModelChanges, 0, 1);
            this.TLPanelPlacement.Controls.Add(this.DXCheckPerformAuditScan, 0, 0);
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
            // DXCheckReviewModelChanges
            // 
            this.DXCheckReviewModelChanges.Dock = System.Windows.Forms.DockStyle.Fill;
            this.DXCheckReviewModelChanges.Location = new System.Drawing.Point(3, 29);
            this.DXCheckReviewModelChanges.Name = "DXCheckReviewModelChanges";
            this.DXCheckReviewModelChanges.Properties.Caption = "Review &Model Changes";
            this.DXCheckReviewModelChanges.Size = new System.Drawing.Size(229, 20);
            this.DXCheckReviewModelChanges.TabIndex = 9;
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
            // DXLabelFile
            // 
            this.DXLabelFile.Dock = System.Windows.Forms.DockStyle.Fill;
            this.DXLabelFile.Location = new System.Drawing.Point(3, 3);
            this.DXLabelFile.Name = "DXLabelFile";
            this.DXLabelFile.Size = new System.Drawing.Size(62, 20);
            this.DXLabelFile.TabIndex = 4;
            this.DXLabelFile.Text = "&Schedule File";
            // 
            // DXDropDownButtonSettings
            // 
            this.DXDropDownButtonSettings.Dock = System.Windows.Forms.DockStyle.Left;
            this.DXDropDownButtonSettings.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show;
            this.DXDropDownButtonSettings.Location = new System.Drawing.Point(28, 0);
            this.DXDropDownButtonSettings.Name = "DXDropDownButtonSettings";
            this.DXDropDownButtonSettings.Size = new System.Drawing.Size(24, 24);
            this.DXDropDownButtonSettings.TabIndex = 13;
            this.DXDropDownButtonSettings.ShowDropDownControl += new DevExpress.XtraEditors.ShowDropDownControlEventHandler(this.DXDropDownButtonSettings_ShowDropDownControl);
            // 
            // DXPanelSeparator3
            // 
            this.DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.DXPanelSeparator3.Dock = System.Windows.Forms.DockStyle.Left;
            this.DXPanelSeparator3.Location = new System.Drawing.Point(24, 0);
            this.DXPanelSeparator3.Name = "DXPanelSeparator3";
            this.DXPanelSeparator3.Size = new System.Drawing.Size(4, 24);
            this.DXPanelSeparator3.TabIndex = 12;
            // 
            // PalScheduleSelector
            // 
            this.PalScheduleSelector.ButtonCaption = "&Browse";
            this.PalScheduleSelector.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalScheduleSelector.Location = new System.Drawing.Point(71, 3);
            this.PalScheduleSelector.Name = "PalScheduleSelector";
            this.PalScheduleSelector.Size = new System.Drawing.Size(414, 20);
            this.PalScheduleSelector.TabIndex = 7;
            // 
            // SRAReimportSettingsDialog
            // 
            this.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace;
            this.Appearance.Options.UseBackColor = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(498, 188);
            this.Location = new System.Drawing.Point(0, 0);
            this.Margin = new System.Windows.Forms.Padding(12);
            this.Name = "SRAReimportSettingsDialog";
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
            ((System.ComponentModel.ISupportInitialize)(this.DXCheckReviewModelChanges.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXCheckPerformAuditScan.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelSeparator3)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

		}

		internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel1;
		private DevExpress.XtraEditors.LabelControl DXLabelFile;
		internal DevExpress.XtraEditors.DropDownButton DXDropDownButtonSettings;
		internal DevExpress.XtraEditors.PanelControl DXPanelSeparator3;
		internal PalGroupControl PalGroupControlDestination;
		internal System.Windows.Forms.TableLayoutPanel TLPanelPlacement;
		internal DevExpress.XtraEditors.CheckEdit DXCheckPerformAuditScan;
		internal DevExpress.XtraEditors.CheckEdit DXCheckReviewModelChanges;
        private PalFileSelector PalScheduleSelector;
		#endregion
	}
}
