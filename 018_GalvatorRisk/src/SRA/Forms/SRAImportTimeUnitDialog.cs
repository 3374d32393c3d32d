/*
 * Lets the user pick one task time unit (Hour, Day, Week, Month or Year) for an SRA import and
 * copies it to and from an SRAImportSettings object. SetDialogState loads the settings'
 * TaskTimeUnitType into the radio group, and GetDialogState writes the selection back. Both go
 * through PalRadioGroupTimeUnit_Value, which maps the enum to item positions 0 to 4. The
 * m_PreventEvents flag links SetDialogState and UpdateDialog, and the OK button uses Validate to
 * decide whether the dialog closes.
 */
using DevExpress.XtraEditors;
using Galvator.DT.CoreUI;
using Galvator.DT.Localization;
using Galvator.Risk.Main;
using Galvator.Risk.Schedule;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Galvator.Risk.SRA.Forms
{
    internal class SRAImportTimeUnitDialog : SRABaseDialog, ISRAImportTimeUnitDialog
    {
        #region Data Members

        /// <summary>
        /// While true, UpdateDialog returns at once; SetDialogState raises it for the time it
        /// writes to the radio group.
        /// </summary>
        private bool m_PreventEvents = false;

        #endregion

        #region Construction/Destruction

        internal SRAImportTimeUnitDialog(RiskContext p_Context)
            : base(p_Context)
        {
            InitializeComponent();

            // Localize
            Localizer.SetWindowCaption(null);
            Localizer.SetControlText(PalGroupOptions);
            // The order of this list must match the radio items and the index mapping in
            // PalRadioGroupTimeUnit_Value, so that position 2 is "Week" in both.
            Localizer.SetRadioButtonItems(PalRadioGroupTimeUnit,
                new List<string>() { "Hour", "Day", "Week", "Month", "Year" } );
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Update dialog
        /// </summary>
        public void UpdateDialog()
        {
            // Returns early while SetDialogState is loading values, so any call reached during
            // that load does nothing.
            if (m_PreventEvents)
            {
                return;
            }

            try
            {
            }
            finally
            {
                m_PreventEvents = false;
            }
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Validate
        /// </summary>
        /// <returns></returns>
        private bool Validate()
        {
            return true;
        }
        #endregion

        #region ISRAImportTimeUnitDialog Implementation
        /// <summary>
        /// Set dialog state
        /// </summary>
        /// <param name="p_ImportSettings"></param>
        public void SetDialogState(SRAImportSettings p_ImportSettings)
        {
            // Raised before the radio group is written, so that any UpdateDialog call triggered by
            // the change is skipped.
            m_PreventEvents = true;

            try
            {
                PalRadioGroupTimeUnit_Value = p_ImportSettings.TaskTimeUnitType;
            }
            finally
            {
                // The finally clears the flag even if the assignment throws, and then runs
                // UpdateDialog once on the fully loaded state.
                m_PreventEvents = false;
                UpdateDialog();
            }
        }

        /// <summary>
        /// Get dialog state
        /// </summary>
        /// <param name="p_ImportSettings"></param>
        public void GetDialogState(ref SRAImportSettings p_ImportSettings)
        {
            // The settings object's field is overwritten with the current selection, and no other
            // field is touched.
            p_ImportSettings.TaskTimeUnitType = PalRadioGroupTimeUnit_Value;
        }

        #endregion

        #region Event Handlers

        #region PALRadioGroup events

        /// <summary>
        /// PALRadioGroup Value property
        /// </summary>
        private TaskTimeUnitType PalRadioGroupTimeUnit_Value
        {
            get
            {
                // Maps the selected position to the enum, for example index 3 gives Month.
                switch (PalRadioGroupTimeUnit.SelectedIndex)
                {
                    case 0:
                        return TaskTimeUnitType.Hour;
                    case 1:
                        return TaskTimeUnitType.Day;
                    case 2:
                        return TaskTimeUnitType.Week;
                    case 3:
                        return TaskTimeUnitType.Month;
                    case 4:
                        return TaskTimeUnitType.Year;
                }
                // Any position outside 0 to 4, such as -1 when no item is selected, falls back to
                // Hour.
                return TaskTimeUnitType.Hour;
            }
            set
            {
                // An enum value that is not listed below leaves the index at 0, so the group shows
                // Hour.
                int nIndex = 0;
                switch (value)
                {
                    case TaskTimeUnitType.Hour:
                        nIndex = 0;
                        break;
                    case TaskTimeUnitType.Day:
                        nIndex = 1;
                        break;
                    case TaskTimeUnitType.Week:
                        nIndex = 2;
                        break;
                    case TaskTimeUnitType.Month:
                        nIndex = 3;
                        break;
                    case TaskTimeUnitType.Year:
                        nIndex = 4;
                        break;
                }

                PalRadioGroupTimeUnit.SelectedIndex = nIndex;
            }
        }

        #endregion PALRadioGroup events

        #region Dialog Buttons
        /// <summary>
        /// OnHelpClick
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        protected override void OnHelpClick(object sender, EventArgs e)
        {
            Context.DisplayHelp(HelpContext.SRA_ImportTimeUnitDialog);
        }

        /// <summary>
        /// OnOKClick
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        protected override void OnOKClick(object sender, EventArgs e)
        {
            base.OnOKClick(sender, e);
            // Validate returns true, so DialogResult becomes OK and the form closes. A false
            // result would set None, which in WinForms keeps a modal form open.
            DialogResult = Validate() ? DialogResult.OK : DialogResult.None;
        }

        #endregion

        #endregion

        #region Dispose

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // The designer container is disposed only on an explicit Dispose call, not from the
            // finalizer path.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region Windows Form Designer generated code

        private System.ComponentModel.IContainer components = null;
        internal PalGroupControl PalGroupOptions;
        /// <summary>
        /// Its five items are added in the same order as the index mapping above, and each item
        /// text marks an access key with "&amp;".
        /// </summary>
        private PalRadioGroup PalRadioGroupTimeUnit;

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.PalGroupOptions = new Galvator.DT.CoreUI.PalGroupControl();
            this.PalRadioGroupTimeUnit = new Galvator.DT.CoreUI.PalRadioGroup();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelBottom)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelMain)).BeginInit();
            this.DXPanelMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelRoot)).BeginInit();
            this.DXPanelRoot.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PalGroupOptions)).BeginInit();
            this.PalGroupOptions.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PalRadioGroupTimeUnit.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // DXPanelBottom
            // 
            this.DXPanelBottom.Location = new System.Drawing.Point(10, 312);
            this.DXPanelBottom.Margin = new System.Windows.Forms.Padding(2);
            this.DXPanelBottom.Size = new System.Drawing.Size(780, 46);
            this.DXPanelBottom.TabIndex = 8;
            // 
            // DXPanelMain
            // 
            this.DXPanelMain.Controls.Add(this.PalGroupOptions);
            this.DXPanelMain.Margin = new System.Windows.Forms.Padding(2);
            this.DXPanelMain.Size = new System.Drawing.Size(780, 293);
            this.DXPanelMain.TabIndex = 5;
            // 
            // DXPanelRoot
            // 
            this.DXPanelRoot.Margin = new System.Windows.Forms.Padding(2);
            this.DXPanelRoot.Size = new System.Drawing.Size(800, 368);
            this.DXPanelRoot.TabIndex = 4;
            // 
            // PalGroupOptions
            // 
            this.PalGroupOptions.AutoSize = true;
            this.PalGroupOptions.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.PalGroupOptions.Controls.Add(this.PalRadioGroupTimeUnit);
            this.PalGroupOptions.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText;
            this.PalGroupOptions.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalGroupOptions.Location = new System.Drawing.Point(0, 0);
            this.PalGroupOptions.Margin = new System.Windows.Forms.Padding(0, 5, 0, 0);
            this.PalGroupOptions.Name = "PalGroupOptions";
            this.PalGroupOptions.Padding = new System.Windows.Forms.Padding(11, 0, 7, 0);
            this.PalGroupOptions.Size = new System.Drawing.Size(780, 293);
            this.PalGroupOptions.TabIndex = 6;
            this.PalGroupOptions.Text = "Options";
            // 
            // PalRadioGroupTimeUnit
            // 
            this.PalRadioGroupTimeUnit.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalRadioGroupTimeUnit.Location = new System.Drawing.Point(14, 45);
            this.PalRadioGroupTimeUnit.Margin = new System.Windows.Forms.Padding(0);
            this.PalRadioGroupTimeUnit.Name = "PalRadioGroupTimeUnit";
            this.PalRadioGroupTimeUnit.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.PalRadioGroupTimeUnit.Properties.Appearance.Options.UseBackColor = true;
            this.PalRadioGroupTimeUnit.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.PalRadioGroupTimeUnit.Properties.Columns = 1;
            this.PalRadioGroupTimeUnit.Properties.Items.AddRange(new DevExpress.XtraEditors.Controls.RadioGroupItem[] {
            new DevExpress.XtraEditors.Controls.RadioGroupItem(null, "&Hour"),
            new DevExpress.XtraEditors.Controls.RadioGroupItem(null, "&Day"),
            new DevExpress.XtraEditors.Controls.RadioGroupItem(null, "&Week"),
            new DevExpress.XtraEditors.Controls.RadioGroupItem(null, "&Month"),
            new DevExpress.XtraEditors.Controls.RadioGroupItem(null, "&Year")});
            this.PalRadioGroupTimeUnit.Size = new System.Drawing.Size(756, 245);
            this.PalRadioGroupTimeUnit.TabIndex = 7;
            // 
            // SRAImportTimeUnitDialog
            // 
            this.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace;
            this.Appearance.Options.UseBackColor = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(12F, 25F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(800, 368);
            this.Location = new System.Drawing.Point(0, 0);
            this.Margin = new System.Windows.Forms.Padding(2);
            this.Name = "SRAImportTimeUnitDialog";
            this.Text = "SRAImportTimeUnitDialog";
            this.Controls.SetChildIndex(this.DXPanelRoot, 0);
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelBottom)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelMain)).EndInit();
            this.DXPanelMain.ResumeLayout(false);
            this.DXPanelMain.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelRoot)).EndInit();
            this.DXPanelRoot.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.PalGroupOptions)).EndInit();
            this.PalGroupOptions.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.PalRadioGroupTimeUnit.Properties)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}
