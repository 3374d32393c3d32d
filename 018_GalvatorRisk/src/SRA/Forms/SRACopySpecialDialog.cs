/*
 * Shows a check box for each task column that can be copied, and moves the user's choice to and
 * from a CopySettings object. SetDialogState loads the boxes from the settings, and GetDialogState
 * writes them back. The Duration box controls nine of the other boxes: it copies its value into
 * the distribution, estimate, parameter and truncation boxes, and, through UpdateDialog, disables
 * Distribution while it is checked. UpdateDialog and SetDialogState share the m_PreventEvents flag
 * to stop nested refreshes while state is being loaded. Both OK and the "set as defaults" menu
 * entry refuse to go on when no box is checked.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using DevExpress.Utils;
using DevExpress.Utils.Menu;
using DevExpress.XtraEditors;

using Galvator.DT.CoreUI;

using Galvator.Risk.Common;
using Galvator.Risk.Main;
using Galvator.Risk.Schedule;
using Galvator.Risk.Schedule.GanttControl;

namespace Galvator.Risk.SRA.Forms
{
    internal class SRACopySpecialDialog : SRABaseDialog, ISRACopySpecialDialog
    {
        #region Constructor

        /// <summary>
        /// Builds the designer controls, passes the window, the group and each check box to the
        /// localizer, then sets up the settings drop-down button through the base dialog.
        /// </summary>
        internal SRACopySpecialDialog(RiskContext p_Context) : base(p_Context)
        {
            InitializeComponent();
            // --- LOCALIZE CONTROLS
            this.Localizer.SetWindowCaption(null, null, null, null);
            this.Localizer.SetControlText(PalGroupColumnsToSelect, null, null, null, null, null);
            this.Localizer.SetControlText(PalCheckDuration, null, null, null, null, null);
            this.Localizer.SetControlText(PalCheckDistribution, null, null, null, null, null);
            this.Localizer.SetControlText(PalCheckOptimistic, null, null, null, null, null);
            this.Localizer.SetControlText(PalCheckMostLikely, null, null, null, null, null);
            this.Localizer.SetControlText(PalCheckPessimistic, null, null, null, null, null);
            this.Localizer.SetControlText(PalCheckParameters1to3, null, null, null, null, null);
            this.Localizer.SetControlText(PalCheckParameter4, null, null, null, null, null);
            this.Localizer.SetControlText(PalCheckParameter5, null, null, null, null, null);
            this.Localizer.SetControlText(PalCheckTruncationMin, null, null, null, null, null);
            this.Localizer.SetControlText(PalCheckTruncationMax, null, null, null, null, null);
            this.Localizer.SetControlText(PalCheckDelayStart, null, null, null, null, null);
            this.Localizer.SetControlText(PalCheckAdditionalCost, null, null, null, null, null);

            // No menu items are added here; they are rebuilt each time the drop-down opens, in
            // DXDropDownButtonSettings_ShowDropDownControl.
            base.InitializeStandardDropDownButton(DXDropDownButtonSettings, StandardDropDownButton.Settings, null);
        }
        #endregion

        #region Events

        /// <summary>
        /// Raised from the settings menu only after Validate passes; the dialog itself stores
        /// nothing, so the subscriber decides what becomes the default.
        /// </summary>
        public event System.EventHandler SetAsDefaults;
        /// <summary>
        /// Raised without validation; the dialog changes no check box itself when this fires.
        /// </summary>
        public event System.EventHandler ResetToDefaults;

        #endregion

        /// <summary>
        /// Enables Distribution only while Duration is unchecked. Returns at once if a refresh or a
        /// state load is already running, so a call made during SetDialogState does nothing until
        /// that method's finally block calls it again.
        /// </summary>
        public void UpdateDialog()
        {
            if (m_PreventEvents)
                return;
            try
            {
                // Stays set while the change is made, so any handler that re-enters UpdateDialog
                // returns at once; the finally clears it even if the assignment throws.
                m_PreventEvents = true;
                PalCheckDistribution.Enabled = !PalCheckDuration.Checked;
            }
            finally
            {
                m_PreventEvents = false;
            }
        }

        /// <summary>
        /// Returns false and shows the localized NoColumnSelected message when all twelve boxes are
        /// unchecked; one checked box of any kind is enough to pass.
        /// </summary>
        private bool Validate()
        {
            // Validate that a column is selected.
            if (!PalCheckDuration.Checked &&
                !PalCheckDistribution.Checked &&
                !PalCheckOptimistic.Checked &&
                !PalCheckMostLikely.Checked &&
                !PalCheckPessimistic.Checked &&
                !PalCheckParameters1to3.Checked &&
                !PalCheckParameter4.Checked &&
                !PalCheckParameter5.Checked &&
                !PalCheckTruncationMin.Checked &&
                !PalCheckTruncationMax.Checked &&
                !PalCheckDelayStart.Checked &&
                !PalCheckAdditionalCost.Checked)
            {
                this.Context.DisplayFormMessage(this, this.Localizer.Message("NoColumnSelected"), null);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Copies the selection from p_Settings into the boxes. Duration must stay the first
        /// assignment: its CheckedChanged handler overwrites nine other boxes, and the later
        /// assignments then replace those values with the stored ones. If Duration moved lower, its
        /// cascade would overwrite values already loaded.
        /// </summary>
        public void SetDialogState(CopySettings p_Settings)
        {
            m_PreventEvents = true;
            try
            {
                this.PalCheckDuration.Checked = p_Settings.getColumnSelected(ColumnNames.Duration);
                this.PalCheckDistribution.Checked = p_Settings.getColumnSelected(CustomTaskColumnNames.Distribution);

                this.PalCheckOptimistic.Checked = p_Settings.getColumnSelected(CustomTaskColumnNames.Optimistic);
                this.PalCheckMostLikely.Checked = p_Settings.getColumnSelected(CustomTaskColumnNames.MostLikely);
                this.PalCheckPessimistic.Checked = p_Settings.getColumnSelected(CustomTaskColumnNames.Pessimistic);

                // Three stored columns share one box, which is checked only if all three are
                // selected; with Param1 and Param2 selected but Param3 not, the box stays
                // unchecked.
                this.PalCheckParameters1to3.Checked =
                    p_Settings.getColumnSelected(CustomTaskColumnNames.Param1) &&
                    p_Settings.getColumnSelected(CustomTaskColumnNames.Param2) &&
                    p_Settings.getColumnSelected(CustomTaskColumnNames.Param3);
                this.PalCheckParameter4.Checked = p_Settings.getColumnSelected(CustomTaskColumnNames.Param4);
                this.PalCheckParameter5.Checked = p_Settings.getColumnSelected(CustomTaskColumnNames.Param5);

                this.PalCheckTruncationMin.Checked = p_Settings.getColumnSelected(CustomTaskColumnNames.TruncationMin);
                this.PalCheckTruncationMax.Checked = p_Settings.getColumnSelected(CustomTaskColumnNames.TruncationMax);

                this.PalCheckDelayStart.Checked = p_Settings.getColumnSelected(Schedule.ColumnNames.StartDelay); ;
                this.PalCheckAdditionalCost.Checked = p_Settings.getColumnSelected(Schedule.ColumnNames.TaskAddedCost); ;

            }
            finally
            {
                // The flag is cleared before UpdateDialog is called, because UpdateDialog returns
                // early while it is set; this call brings Distribution's enabled state in line
                // with the loaded Duration value.
                m_PreventEvents = false;
                UpdateDialog();
            }
        }

        /// <summary>
        /// Writes every box back into p_Settings, the reverse of SetDialogState; each column read
        /// there is set here, whether or not its box is enabled.
        /// </summary>
        public void GetDialogState(CopySettings p_Settings)
        {
            p_Settings.setColumnSelected(ColumnNames.Duration, this.PalCheckDuration.Checked);
            p_Settings.setColumnSelected(CustomTaskColumnNames.Distribution, this.PalCheckDistribution.Checked);

            p_Settings.setColumnSelected(CustomTaskColumnNames.Optimistic, this.PalCheckOptimistic.Checked);
            p_Settings.setColumnSelected(CustomTaskColumnNames.MostLikely, this.PalCheckMostLikely.Checked);
            p_Settings.setColumnSelected(CustomTaskColumnNames.Pessimistic, this.PalCheckPessimistic.Checked);

            // One box feeds three columns, so a mixed state comes back uniform: Param1 true,
            // Param2 true and Param3 false load as an unchecked box and are then saved as false
            // for all three.
            p_Settings.setColumnSelected(CustomTaskColumnNames.Param1, this.PalCheckParameters1to3.Checked);
            p_Settings.setColumnSelected(CustomTaskColumnNames.Param2, this.PalCheckParameters1to3.Checked);
            p_Settings.setColumnSelected(CustomTaskColumnNames.Param3, this.PalCheckParameters1to3.Checked);
            p_Settings.setColumnSelected(CustomTaskColumnNames.Param4, this.PalCheckParameter4.Checked);
            p_Settings.setColumnSelected(CustomTaskColumnNames.Param5, this.PalCheckParameter5.Checked);

            p_Settings.setColumnSelected(CustomTaskColumnNames.TruncationMin, this.PalCheckTruncationMin.Checked);
            p_Settings.setColumnSelected(CustomTaskColumnNames.TruncationMax, this.PalCheckTruncationMax.Checked);

            p_Settings.setColumnSelected(Schedule.ColumnNames.StartDelay, this.PalCheckDelayStart.Checked);
            p_Settings.setColumnSelected(Schedule.ColumnNames.TaskAddedCost, this.PalCheckAdditionalCost.Checked);
        }

        #region Protected Methods

        protected override void OnHelpClick(object sender, EventArgs e)
        {
            Context.DisplayHelp(HelpContext.SRA_CopySpecialDialog);
        }

        /// <summary>
        /// Setting DialogResult to None keeps the modal dialog open, so the user can fix an empty
        /// selection after seeing the message.
        /// </summary>
        protected override void OnOKClick(object sender, EventArgs e)
        {
            DialogResult = Validate() ? DialogResult.OK : DialogResult.None;
        }

        #endregion

        /// <summary>
        /// Clears the popup before adding its two entries, so opening it again and again does not
        /// pile up duplicates. The cast throws if the button's DropDownControl is not a
        /// DXPopupMenu.
        /// </summary>
        private void DXDropDownButtonSettings_ShowDropDownControl(object sender, ShowDropDownControlEventArgs e)
        {
            DXPopupMenu standardUnitsDropDown = (DXPopupMenu)(((DevExpress.XtraEditors.DropDownButton)sender).DropDownControl);
            standardUnitsDropDown.Items.Clear();

            DXPopupMenuUtil.AddMenuItem(standardUnitsDropDown,
                Context.CommonString(Galvator.DT.Core.CommonString.SetAsDefaults),
                new EventHandler(DXMenuItemSetDefaults_Click), true);

            DXPopupMenuUtil.AddMenuItem(standardUnitsDropDown,
                Context.CommonString(Galvator.DT.Core.CommonString.ResetToDefaults),
                new EventHandler(DXMenuItemResetDefaults_Click), true);
        }

        /// <summary>
        /// Validating here keeps an empty selection from reaching SetAsDefaults subscribers; the
        /// user sees the same message as on OK.
        /// </summary>
        private void DXMenuItemSetDefaults_Click(object sender, EventArgs e)
        {
            if (!Validate())
                return;
            SetAsDefaults?.Invoke(sender, e);
        }

        private void DXMenuItemResetDefaults_Click(object sender, EventArgs e)
        {
            ResetToDefaults?.Invoke(sender, e);
        }
        #region Event Handlers

        /// <summary>
        /// UpdateDialog runs first to switch Distribution's enabled state, then the new Duration
        /// value is copied into the distribution, estimate, parameter and truncation boxes. Delay
        /// Start and Add Cost keep their values. When m_PreventEvents is set, the UpdateDialog call
        /// returns early, but the cascade still runs.
        /// </summary>
        private void PalCheckDuration_CheckedChanged(object sender, EventArgs e)
        {
            UpdateDialog();
            bool bNewValue = this.PalCheckDuration.Checked;
            this.PalCheckDistribution.Checked = bNewValue;
            this.PalCheckOptimistic.Checked = bNewValue;
            this.PalCheckMostLikely.Checked = bNewValue;
            this.PalCheckPessimistic.Checked = bNewValue;
            this.PalCheckParameters1to3.Checked = bNewValue;
            this.PalCheckParameter4.Checked = bNewValue;
            this.PalCheckParameter5.Checked = bNewValue;
            this.PalCheckTruncationMin.Checked = bNewValue;
            this.PalCheckTruncationMax.Checked = bNewValue;
        }

        #endregion

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.TableLayoutOuter = new System.Windows.Forms.TableLayoutPanel();
            this.PalGroupColumnsToSelect = new Galvator.DT.CoreUI.PalGroupControl();
            this.TLPColumnsToSelect = new System.Windows.Forms.TableLayoutPanel();
            this.PalCheckAdditionalCost = new Galvator.DT.CoreUI.PalTLPCheckEdit();
            this.PalCheckTruncationMax = new Galvator.DT.CoreUI.PalTLPCheckEdit();
            this.PalCheckTruncationMin = new Galvator.DT.CoreUI.PalTLPCheckEdit();
            this.PalCheckParameter5 = new Galvator.DT.CoreUI.PalTLPCheckEdit();
            this.PalCheckParameter4 = new Galvator.DT.CoreUI.PalTLPCheckEdit();
            this.PalCheckParameters1to3 = new Galvator.DT.CoreUI.PalTLPCheckEdit();
            this.PalCheckPessimistic = new Galvator.DT.CoreUI.PalTLPCheckEdit();
            this.PalCheckMostLikely = new Galvator.DT.CoreUI.PalTLPCheckEdit();
            this.PalCheckOptimistic = new Galvator.DT.CoreUI.PalTLPCheckEdit();
            this.PalCheckDistribution = new Galvator.DT.CoreUI.PalTLPCheckEdit();
            this.PalCheckDelayStart = new Galvator.DT.CoreUI.PalTLPCheckEdit();
            this.PalCheckDuration = new Galvator.DT.CoreUI.PalTLPCheckEdit();
            this.DXPanelSeparator3 = new DevExpress.XtraEditors.PanelControl();
            this.DXDropDownButtonSettings = new DevExpress.XtraEditors.DropDownButton();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelBottom)).BeginInit();
            this.DXPanelBottom.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelMain)).BeginInit();
            this.DXPanelMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelRoot)).BeginInit();
            this.DXPanelRoot.SuspendLayout();
            this.TableLayoutOuter.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PalGroupColumnsToSelect)).BeginInit();
            this.PalGroupColumnsToSelect.SuspendLayout();
            this.TLPColumnsToSelect.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckAdditionalCost.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckTruncationMax.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckTruncationMin.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckParameter5.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckParameter4.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckParameters1to3.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckPessimistic.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckMostLikely.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckOptimistic.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckDistribution.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckDelayStart.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckDuration.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelSeparator3)).BeginInit();
            this.SuspendLayout();
            // 
            // DXPanelBottom
            // 
            this.DXPanelBottom.Controls.Add(this.DXDropDownButtonSettings);
            this.DXPanelBottom.Controls.Add(this.DXPanelSeparator3);
            this.DXPanelBottom.Location = new System.Drawing.Point(5, 389);
            this.DXPanelBottom.Margin = new System.Windows.Forms.Padding(6);
            this.DXPanelBottom.Size = new System.Drawing.Size(238, 24);
            this.DXPanelBottom.TabIndex = 18;
            this.DXPanelBottom.Controls.SetChildIndex(this.DXPanelSeparator3, 0);
            this.DXPanelBottom.Controls.SetChildIndex(this.DXDropDownButtonSettings, 0);
            // 
            // DXPanelMain
            // 
            this.DXPanelMain.Controls.Add(this.TableLayoutOuter);
            this.DXPanelMain.Margin = new System.Windows.Forms.Padding(6);
            this.DXPanelMain.Size = new System.Drawing.Size(238, 379);
            // 
            // DXPanelRoot
            // 
            this.DXPanelRoot.Margin = new System.Windows.Forms.Padding(12);
            this.DXPanelRoot.Size = new System.Drawing.Size(248, 418);
            // 
            // TableLayoutOuter
            // 
            this.TableLayoutOuter.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.TableLayoutOuter.ColumnCount = 1;
            this.TableLayoutOuter.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.TableLayoutOuter.Controls.Add(this.PalGroupColumnsToSelect, 0, 0);
            this.TableLayoutOuter.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TableLayoutOuter.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize;
            this.TableLayoutOuter.Location = new System.Drawing.Point(0, 0);
            this.TableLayoutOuter.Name = "TableLayoutOuter";
            this.TableLayoutOuter.RowCount = 1;
            this.TableLayoutOuter.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutOuter.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 379F));
            this.TableLayoutOuter.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 379F));
            this.TableLayoutOuter.Size = new System.Drawing.Size(238, 379);
            this.TableLayoutOuter.TabIndex = 3;
            // 
            // PalGroupColumnsToSelect
            // 
            this.PalGroupColumnsToSelect.AutoSize = true;
            this.PalGroupColumnsToSelect.Controls.Add(this.TLPColumnsToSelect);
            this.PalGroupColumnsToSelect.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText;
            this.PalGroupColumnsToSelect.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalGroupColumnsToSelect.Location = new System.Drawing.Point(0, 0);
            this.PalGroupColumnsToSelect.Margin = new System.Windows.Forms.Padding(0);
            this.PalGroupColumnsToSelect.Name = "PalGroupColumnsToSelect";
            this.PalGroupColumnsToSelect.Padding = new System.Windows.Forms.Padding(7, 5, 7, 5);
            this.PalGroupColumnsToSelect.Size = new System.Drawing.Size(238, 379);
            this.PalGroupColumnsToSelect.TabIndex = 4;
            this.PalGroupColumnsToSelect.Text = "Columns to Select";
            // 
            // TLPColumnsToSelect
            // 
            this.TLPColumnsToSelect.AutoSize = true;
            this.TLPColumnsToSelect.ColumnCount = 1;
            this.TLPColumnsToSelect.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.TLPColumnsToSelect.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.TLPColumnsToSelect.Controls.Add(this.PalCheckAdditionalCost, 0, 11);
            this.TLPColumnsToSelect.Controls.Add(this.PalCheckTruncationMax, 0, 9);
            this.TLPColumnsToSelect.Controls.Add(this.PalCheckTruncationMin, 0, 8);
            this.TLPColumnsToSelect.Controls.Add(this.PalCheckParameter5, 0, 7);
            this.TLPColumnsToSelect.Controls.Add(this.PalCheckParameter4, 0, 6);
            this.TLPColumnsToSelect.Controls.Add(this.PalCheckParameters1to3, 0, 5);
            this.TLPColumnsToSelect.Controls.Add(this.PalCheckPessimistic, 0, 4);
            this.TLPColumnsToSelect.Controls.Add(this.PalCheckMostLikely, 0, 3);
            this.TLPColumnsToSelect.Controls.Add(this.PalCheckOptimistic, 0, 2);
            this.TLPColumnsToSelect.Controls.Add(this.PalCheckDistribution, 0, 1);
            this.TLPColumnsToSelect.Controls.Add(this.PalCheckDelayStart, 0, 10);
            this.TLPColumnsToSelect.Controls.Add(this.PalCheckDuration, 0, 0);
            this.TLPColumnsToSelect.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TLPColumnsToSelect.Location = new System.Drawing.Point(9, 28);
            this.TLPColumnsToSelect.Name = "TLPColumnsToSelect";
            this.TLPColumnsToSelect.RowCount = 13;
            this.TLPColumnsToSelect.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPColumnsToSelect.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPColumnsToSelect.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPColumnsToSelect.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPColumnsToSelect.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPColumnsToSelect.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPColumnsToSelect.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPColumnsToSelect.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPColumnsToSelect.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPColumnsToSelect.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPColumnsToSelect.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPColumnsToSelect.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPColumnsToSelect.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPColumnsToSelect.Size = new System.Drawing.Size(220, 344);
            this.TLPColumnsToSelect.TabIndex = 5;
            // 
            // PalCheckAdditionalCost
            // 
            this.PalCheckAdditionalCost.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalCheckAdditionalCost.Location = new System.Drawing.Point(0, 301);
            this.PalCheckAdditionalCost.Margin = new System.Windows.Forms.Padding(0, 4, 3, 3);
            this.PalCheckAdditionalCost.Name = "PalCheckAdditionalCost";
            this.PalCheckAdditionalCost.Properties.Caption = "Add Cost";
            this.PalCheckAdditionalCost.Size = new System.Drawing.Size(275, 20);
            this.PalCheckAdditionalCost.TabIndex = 17;
            // 
            // PalCheckTruncationMax
            // 
            this.PalCheckTruncationMax.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalCheckTruncationMax.Location = new System.Drawing.Point(18, 247);
            this.PalCheckTruncationMax.Margin = new System.Windows.Forms.Padding(18, 4, 3, 3);
            this.PalCheckTruncationMax.Name = "PalCheckTruncationMax";
            this.PalCheckTruncationMax.Properties.Caption = "Truncation Max";
            this.PalCheckTruncationMax.Size = new System.Drawing.Size(257, 20);
            this.PalCheckTruncationMax.TabIndex = 15;
            // 
            // PalCheckTruncationMin
            // 
            this.PalCheckTruncationMin.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalCheckTruncationMin.Location = new System.Drawing.Point(18, 220);
            this.PalCheckTruncationMin.Margin = new System.Windows.Forms.Padding(18, 4, 3, 3);
            this.PalCheckTruncationMin.Name = "PalCheckTruncationMin";
            this.PalCheckTruncationMin.Properties.Caption = "Truncation Min";
            this.PalCheckTruncationMin.Size = new System.Drawing.Size(257, 20);
            this.PalCheckTruncationMin.TabIndex = 14;
            // 
            // PalCheckParameter5
            // 
            this.PalCheckParameter5.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalCheckParameter5.Location = new System.Drawing.Point(18, 193);
            this.PalCheckParameter5.Margin = new System.Windows.Forms.Padding(18, 4, 3, 3);
            this.PalCheckParameter5.Name = "PalCheckParameter5";
            this.PalCheckParameter5.Properties.Caption = "Parameter 5";
            this.PalCheckParameter5.Size = new System.Drawing.Size(257, 20);
            this.PalCheckParameter5.TabIndex = 13;
            // 
            // PalCheckParameter4
            // 
            this.PalCheckParameter4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalCheckParameter4.Location = new System.Drawing.Point(18, 166);
            this.PalCheckParameter4.Margin = new System.Windows.Forms.Padding(18, 4, 3, 3);
            this.PalCheckParameter4.Name = "PalCheckParameter4";
            this.PalCheckParameter4.Properties.Caption = "Parameter 4";
            this.PalCheckParameter4.Size = new System.Drawing.Size(257, 20);
            this.PalCheckParameter4.TabIndex = 12;
            // 
            // PalCheckParameters1to3
            // 
            this.PalCheckParameters1to3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalCheckParameters1to3.Location = new System.Drawing.Point(18, 139);
            this.PalCheckParameters1to3.Margin = new System.Windows.Forms.Padding(18, 4, 3, 3);
            this.PalCheckParameters1to3.Name = "PalCheckParameters1to3";
            this.PalCheckParameters1to3.Properties.Caption = "Parameters 1 to 3";
            this.PalCheckParameters1to3.Size = new System.Drawing.Size(257, 20);
            this.PalCheckParameters1to3.TabIndex = 11;
            // 
            // PalCheckPessimistic
            // 
            this.PalCheckPessimistic.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalCheckPessimistic.Location = new System.Drawing.Point(18, 112);
            this.PalCheckPessimistic.Margin = new System.Windows.Forms.Padding(18, 4, 3, 3);
            this.PalCheckPessimistic.Name = "PalCheckPessimistic";
            this.PalCheckPessimistic.Properties.Caption = "Pessimistic";
            this.PalCheckPessimistic.Size = new System.Drawing.Size(257, 20);
            this.PalCheckPessimistic.TabIndex = 10;
            // 
            // PalCheckMostLikely
            // 
            this.PalCheckMostLikely.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalCheckMostLikely.Location = new System.Drawing.Point(18, 85);
            this.PalCheckMostLikely.Margin = new System.Windows.Forms.Padding(18, 4, 3, 3);
            this.PalCheckMostLikely.Name = "PalCheckMostLikely";
            this.PalCheckMostLikely.Properties.Caption = "Most Likely";
            this.PalCheckMostLikely.Size = new System.Drawing.Size(257, 20);
            this.PalCheckMostLikely.TabIndex = 9;
            // 
            // PalCheckOptimistic
            // 
            this.PalCheckOptimistic.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalCheckOptimistic.Location = new System.Drawing.Point(18, 58);
            this.PalCheckOptimistic.Margin = new System.Windows.Forms.Padding(18, 4, 3, 3);
            this.PalCheckOptimistic.Name = "PalCheckOptimistic";
            this.PalCheckOptimistic.Properties.Caption = "Optimistic";
            this.PalCheckOptimistic.Size = new System.Drawing.Size(257, 20);
            this.PalCheckOptimistic.TabIndex = 8;
            // 
            // PalCheckDistribution
            // 
            this.PalCheckDistribution.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalCheckDistribution.Location = new System.Drawing.Point(18, 31);
            this.PalCheckDistribution.Margin = new System.Windows.Forms.Padding(18, 4, 3, 3);
            this.PalCheckDistribution.Name = "PalCheckDistribution";
            this.PalCheckDistribution.Properties.Caption = "Distribution";
            this.PalCheckDistribution.Size = new System.Drawing.Size(257, 20);
            this.PalCheckDistribution.TabIndex = 7;
            // 
            // PalCheckDelayStart
            // 
            this.PalCheckDelayStart.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalCheckDelayStart.Location = new System.Drawing.Point(0, 274);
            this.PalCheckDelayStart.Margin = new System.Windows.Forms.Padding(0, 4, 3, 3);
            this.PalCheckDelayStart.Name = "PalCheckDelayStart";
            this.PalCheckDelayStart.Properties.Caption = "Delay Start";
            this.PalCheckDelayStart.Size = new System.Drawing.Size(275, 20);
            this.PalCheckDelayStart.TabIndex = 16;
            // 
            // PalCheckDuration
            // 
            this.PalCheckDuration.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalCheckDuration.Location = new System.Drawing.Point(0, 4);
            this.PalCheckDuration.Margin = new System.Windows.Forms.Padding(0, 4, 3, 3);
            this.PalCheckDuration.Name = "PalCheckDuration";
            this.PalCheckDuration.Properties.Caption = "Duration";
            this.PalCheckDuration.Size = new System.Drawing.Size(275, 20);
            this.PalCheckDuration.TabIndex = 6;
            this.PalCheckDuration.CheckedChanged += new System.EventHandler(this.PalCheckDuration_CheckedChanged);
            // 
            // DXPanelSeparator3
            // 
            this.DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.DXPanelSeparator3.Dock = System.Windows.Forms.DockStyle.Left;
            this.DXPanelSeparator3.Location = new System.Drawing.Point(24, 0);
            this.DXPanelSeparator3.Name = "DXPanelSeparator3";
            this.DXPanelSeparator3.Size = new System.Drawing.Size(4, 24);
            this.DXPanelSeparator3.TabIndex = 20;
            // 
            // DXDropDownButtonSettings
            // 
            this.DXDropDownButtonSettings.Dock = System.Windows.Forms.DockStyle.Left;
            this.DXDropDownButtonSettings.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show;
            this.DXDropDownButtonSettings.Location = new System.Drawing.Point(28, 0);
            this.DXDropDownButtonSettings.Name = "DXDropDownButtonSettings";
            this.DXDropDownButtonSettings.Size = new System.Drawing.Size(24, 24);
            this.DXDropDownButtonSettings.TabIndex = 21;
            this.DXDropDownButtonSettings.ShowDropDownControl += new DevExpress.XtraEditors.ShowDropDownControlEventHandler(this.DXDropDownButtonSettings_ShowDropDownControl);
            // 
            // SRACopySpecialDialog
            // 
            this.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace;
            this.Appearance.Options.UseBackColor = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(248, 418);
            this.Location = new System.Drawing.Point(0, 0);
            this.Margin = new System.Windows.Forms.Padding(12);
            this.Name = "SRACopySpecialDialog";
            this.Text = "Copy Special";
            this.Controls.SetChildIndex(this.DXPanelRoot, 0);
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelBottom)).EndInit();
            this.DXPanelBottom.ResumeLayout(false);
            this.DXPanelBottom.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelMain)).EndInit();
            this.DXPanelMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelRoot)).EndInit();
            this.DXPanelRoot.ResumeLayout(false);
            this.TableLayoutOuter.ResumeLayout(false);
            this.TableLayoutOuter.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PalGroupColumnsToSelect)).EndInit();
            this.PalGroupColumnsToSelect.ResumeLayout(false);
            this.PalGroupColumnsToSelect.PerformLayout();
            this.TLPColumnsToSelect.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckAdditionalCost.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckTruncationMax.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckTruncationMin.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckParameter5.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckParameter4.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckParameters1to3.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckPessimistic.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckMostLikely.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckOptimistic.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckDistribution.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckDelayStart.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckDuration.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelSeparator3)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        /// <summary>
        /// Disposes the designer container if one was created, then lets the base dialog release
        /// the rest.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
                components.Dispose();
            base.Dispose(disposing);
        }

        /// <summary>
        /// True while UpdateDialog or SetDialogState is changing boxes; only UpdateDialog reads it.
        /// </summary>
        private bool m_PreventEvents;
        private System.ComponentModel.IContainer components;

        internal System.Windows.Forms.TableLayoutPanel TableLayoutOuter;

        private Galvator.DT.CoreUI.PalGroupControl PalGroupColumnsToSelect;
        private System.Windows.Forms.TableLayoutPanel TLPColumnsToSelect;
        /// <summary>
        /// Delay Start and Add Cost sit at the outer indent with Duration; the designer indents the
        /// other nine boxes under Duration, the same set that Duration's handler cascades to.
        /// </summary>
        private Galvator.DT.CoreUI.PalTLPCheckEdit PalCheckDelayStart;
        internal DevExpress.XtraEditors.PanelControl DXPanelSeparator3;
        private Galvator.DT.CoreUI.PalTLPCheckEdit PalCheckDuration;
        private Galvator.DT.CoreUI.PalTLPCheckEdit PalCheckOptimistic;
        private Galvator.DT.CoreUI.PalTLPCheckEdit PalCheckDistribution;
        private Galvator.DT.CoreUI.PalTLPCheckEdit PalCheckAdditionalCost;
        private Galvator.DT.CoreUI.PalTLPCheckEdit PalCheckTruncationMax;
        private Galvator.DT.CoreUI.PalTLPCheckEdit PalCheckTruncationMin;
        private Galvator.DT.CoreUI.PalTLPCheckEdit PalCheckParameter5;
        private Galvator.DT.CoreUI.PalTLPCheckEdit PalCheckParameter4;
        private Galvator.DT.CoreUI.PalTLPCheckEdit PalCheckParameters1to3;
        private Galvator.DT.CoreUI.PalTLPCheckEdit PalCheckPessimistic;
        private Galvator.DT.CoreUI.PalTLPCheckEdit PalCheckMostLikely;
        internal DevExpress.XtraEditors.DropDownButton DXDropDownButtonSettings;

    }
}
