/*
 * Shows a dialog for choosing what to clear from a model: input distributions on tasks, and
 * outputs on summary tasks, tasks and milestone tasks, each output row with its own list of
 * columns. SetDialogState fills the controls from a TaskTemplateSettings and a set of visible
 * columns, and GetDialogState copies the choices back into a settings object. Pressing OK closes
 * the dialog only when at least one of the four main check boxes is ticked. The m_PreventEvents
 * flag lets SetDialogState change many controls without each CheckedChanged handler running
 * UpdateDialog partway through the fill.
 */
using DevExpress.XtraEditors;
using Galvator.DT.CoreUI;
using System;
using System.Linq;
using System.Windows.Forms;

namespace Galvator.Risk.SRA.Forms
{
    /// <summary>
    /// Each main check box is matched with the control it governs: the input check box controls the
    /// skip option, and each output check box controls the column list in its row.
    /// </summary>
    internal class SRAClearModelDialog : SRABaseDialog, ISRAClearModelDialog
    {
        //=========================================================================================
        #region Constructors
        //=========================================================================================
        internal SRAClearModelDialog(Main.RiskContext p_Context)
            : base(p_Context)
        {
            // The controls must exist before the localizer can set their text, so
            // InitializeComponent runs first.
            InitializeComponent();
            Localizer.SetWindowCaption();
            Localizer.SetControlText(PalGroupRemoveInputs);
            Localizer.SetControlText(PalGroupRemoveOutputs);
            Localizer.SetControlText(PalCheckInputSubTasks);
            Localizer.SetControlText(PalCheckSkipManualDistributions);
            Localizer.SetControlText(PalCheckOutputSummaryTasks);
            Localizer.SetControlText(PalCheckOutputSubTasks);
            Localizer.SetControlText(PalCheckOutputMilestoneTasks);
            Localizer.SetControlText(PalTLPLabelForColumns);
            // Only the first "For Columns" label is localized. The labels in the second and third
            // rows copy its text, so all three rows show the same caption.
            PalTLPLabelForColumns2.Text = PalTLPLabelForColumns3.Text = PalTLPLabelForColumns.Text;
            // Raises the designer's MinItemsChecked value of 0 to 1 for all three column lists.
            PalComboCheckOutputSummaryTaskColumns.MinItemsChecked = 1;
            PalComboCheckOutputSubTaskColumns.MinItemsChecked = 1;
            PalComboCheckOutputMilestoneTaskColumns.MinItemsChecked = 1;
        }
        //=========================================================================================
        #endregion
        #region ISRAClearModelDialog Members
        //=========================================================================================
        public void UpdateDialog()
        {
            // While SetDialogState is filling the controls the flag is set, so CheckedChanged
            // events fired by the fill return here at once. The flag also stops this method from
            // re-entering itself if changing Enabled or Visible raises further events.
            if (m_PreventEvents)
                return;
            try
            {
                m_PreventEvents = true;
                // The skip option is shown and usable only while input clearing is ticked.
                // GetDialogState reads this Enabled state to decide whether to save the skip
                // value.
                PalCheckSkipManualDistributions.Enabled = PalCheckSkipManualDistributions.Visible = PalCheckInputSubTasks.Checked;
                // Each column list can be edited only while the check box in its row is ticked.
                // The list keeps its checked items while it is disabled.
                PalComboCheckOutputSummaryTaskColumns.Enabled = PalCheckOutputSummaryTasks.Checked;
                PalComboCheckOutputSubTaskColumns.Enabled = PalCheckOutputSubTasks.Checked;
                PalComboCheckOutputMilestoneTaskColumns.Enabled = PalCheckOutputMilestoneTasks.Checked;
            }
            finally
            {
                // The flag is cleared in finally so that an exception cannot leave the dialog
                // ignoring every later check change.
                m_PreventEvents = false;
            }
        }
        //-----------------------------------------------------------------------------------------
        private bool Validate()
        {
            // The skip option does not count toward this test. For example, if only "Skip Manual
            // Distributions" is ticked, the message is shown and false is returned.
            if (!(PalCheckInputSubTasks.Checked || PalCheckOutputSummaryTasks.Checked || PalCheckOutputSubTasks.Checked || PalCheckOutputMilestoneTasks.Checked))
            {
                Context.DisplayFormMessage(this, Localizer.Message("NoInputOrOutputSelected"));
                return false;
            }
            return true;
        }
        //-----------------------------------------------------------------------------------------
        public void SetDialogState(TaskTemplateSettings p_Settings, System.Collections.Generic.IEnumerable<Schedule.ColumnNames> p_VisibleColumns)
        {
            // The flag is set before the try block. Every Checked assignment below raises
            // CheckedChanged, and those events must not run UpdateDialog while the lists are half
            // built.
            m_PreventEvents = true;
            try
            {
                // The four main check boxes always start unticked, whatever the settings hold.
                // Only the skip flag and the per-column checks are taken from p_Settings.
                PalCheckInputSubTasks.Checked
                    = false;
                PalCheckSkipManualDistributions.Checked
                    = p_Settings.SkipManualDistributions;
                PalCheckOutputSummaryTasks.Checked
                    = false;
                PalCheckOutputSubTasks.Checked
                    = false;
                PalCheckOutputMilestoneTasks.Checked
                    = false;
                // Each list is cleared and rebuilt from its settings dictionary. Each item's value
                // is the enum key, its text is the localized name, its check state comes from the
                // bool, and it is enabled only if the key is in p_VisibleColumns. An entry set to
                // true whose column is not visible therefore shows as checked but cannot be
                // changed.
                PalComboCheckOutputSummaryTaskColumns.Properties.Items.Clear();
                foreach (System.Collections.Generic.KeyValuePair<Schedule.ColumnNames, bool> kvp in p_Settings.OutputSummaryTaskColumns)
                {
                    PalComboCheckOutputSummaryTaskColumns.Properties.Items.Add(kvp.Key, Utility.LocalizeEnumType(Context, kvp.Key)
                        , kvp.Value ? CheckState.Checked : CheckState.Unchecked, p_VisibleColumns.Contains(kvp.Key));
                }
                PalComboCheckOutputSubTaskColumns.Properties.Items.Clear();
                foreach (System.Collections.Generic.KeyValuePair<Schedule.ColumnNames, bool> kvp in p_Settings.OutputSubTaskColumns)
                {
                    PalComboCheckOutputSubTaskColumns.Properties.Items.Add(kvp.Key, Utility.LocalizeEnumType(Context, kvp.Key)
                        , kvp.Value ? CheckState.Checked : CheckState.Unchecked, p_VisibleColumns.Contains(kvp.Key));
                }
                PalComboCheckOutputMilestoneTaskColumns.Properties.Items.Clear();
                foreach (System.Collections.Generic.KeyValuePair<Schedule.ColumnNames, bool> kvp in p_Settings.OutputMilestoneTaskColumns)
                {
                    PalComboCheckOutputMilestoneTaskColumns.Properties.Items.Add(kvp.Key, Utility.LocalizeEnumType(Context, kvp.Key)
                        , kvp.Value ? CheckState.Checked : CheckState.Unchecked, p_VisibleColumns.Contains(kvp.Key));
                }
            }
            finally
            {
                // The flag must be cleared before UpdateDialog is called, because UpdateDialog
                // returns at once while the flag is set. That call brings the Enabled and Visible
                // states into line with the values just loaded.
                m_PreventEvents = false;
                UpdateDialog();
            }
        }
        //-----------------------------------------------------------------------------------------
        public void GetDialogState(TaskTemplateSettings p_Settings)
        {           
            // DistributionTypeChanged simply mirrors the input check box.
            p_Settings.DistributionTypeChanged
                = PalCheckInputSubTasks.Checked;
            // When input clearing is not ticked, the skip option is disabled. In that case
            // SkipManualDistributions is left as it was and is not overwritten with a hidden
            // value.
            if (PalCheckSkipManualDistributions.Enabled)
            {
                p_Settings.SkipManualDistributions
                    = PalCheckSkipManualDistributions.Checked;
            }
            p_Settings.OutputSummaryTasks
                = PalCheckOutputSummaryTasks.Checked;
            p_Settings.OutputSubTasks
                = PalCheckOutputSubTasks.Checked;
            p_Settings.OutputMilestoneTasks
                = PalCheckOutputMilestoneTasks.Checked;
            // Column flags are written back only for rows whose check box is ticked, so the
            // dictionaries of unticked rows keep their earlier values. The cast to
            // Schedule.ColumnNames works because SetDialogState adds every item with its enum key
            // as the value.
            if (p_Settings.OutputSummaryTasks)
            {
                foreach (DevExpress.XtraEditors.Controls.CheckedListBoxItem item in PalComboCheckOutputSummaryTaskColumns.Properties.Items)
                {
                    p_Settings.OutputSummaryTaskColumns[(Schedule.ColumnNames)item.Value] = item.CheckState == CheckState.Checked;
                }
            }
            if (p_Settings.OutputSubTasks)
            {
                foreach (DevExpress.XtraEditors.Controls.CheckedListBoxItem item in PalComboCheckOutputSubTaskColumns.Properties.Items)
                {
                    p_Settings.OutputSubTaskColumns[(Schedule.ColumnNames)item.Value] = item.CheckState == CheckState.Checked;
                }
            }
            if (p_Settings.OutputMilestoneTasks)
            {
                foreach (DevExpress.XtraEditors.Controls.CheckedListBoxItem item in PalComboCheckOutputMilestoneTaskColumns.Properties.Items)
                {
                    p_Settings.OutputMilestoneTaskColumns[(Schedule.ColumnNames)item.Value] = item.CheckState == CheckState.Checked;
                }
            }
        }
        //=========================================================================================
        #endregion
        #region Base Form Overrides
        //=========================================================================================
        protected override void OnHelpClick(object sender, EventArgs e)
        {
            // Opens the help topic for this dialog through the shared context.
            this.Context.DisplayHelp(Risk.Main.HelpContext.SRA_ClearModelDialog);
        }
        //-----------------------------------------------------------------------------------------
        protected override void OnOKClick(object sender, EventArgs e)
        {
            // Setting DialogResult to None keeps the modal form open after Validate has shown its
            // message, so the user can correct the choices.
            this.DialogResult = Validate() ? DialogResult.OK : DialogResult.None;
        }
        //=========================================================================================
        #endregion
        #region Event Handlers
        //=========================================================================================
        private void PalCheckOutputSummaryTasks_CheckedChanged(object sender, EventArgs e)
        {
            // Ticking or unticking summary-task outputs turns their column list on or off.
            UpdateDialog();
        }
        //-----------------------------------------------------------------------------------------
        private void PalCheckOutputSubTasks_CheckedChanged(object sender, EventArgs e)
        {
            UpdateDialog();
        }
        //-----------------------------------------------------------------------------------------
        private void PalCheckOutputMilestoneTasks_CheckedChanged(object sender, EventArgs e)
        {
            UpdateDialog();
        }
        //-----------------------------------------------------------------------------------------
        private void PalCheckDistributionType_CheckedChanged(object sender, EventArgs e)
        {
            // This handler is wired to PalCheckInputSubTasks, despite its name. It shows or hides
            // the skip option.
            UpdateDialog();
        }
        //=========================================================================================
        #endregion
        #region Protected/Private Members
        //=========================================================================================
        private bool m_PreventEvents;

        //=========================================================================================
        #endregion
        #region Dispose
        //=========================================================================================
        protected override void Dispose(bool disposing)
        {
            // Disposes the designer's component container, if there is one, before the base class
            // tidies up.
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        //=========================================================================================
        #endregion
        #region Windows Form Designer generated code
        //=========================================================================================
        private System.ComponentModel.IContainer components;
        internal System.Windows.Forms.TableLayoutPanel TableLayoutOuter;
        /// <summary>
        /// This group holds the input row: PalCheckInputSubTasks in the left column and the skip
        /// option in the right.
        /// </summary>
        private PalGroupControl PalGroupRemoveInputs;
        private System.Windows.Forms.TableLayoutPanel TLPAddInputs;
        private PalTLPCheckEdit PalCheckSkipManualDistributions;
        /// <summary>
        /// This group holds the three output rows. Each row has a check box, a "For Columns" label
        /// and a column list.
        /// </summary>
        internal PalGroupControl PalGroupRemoveOutputs;
        internal System.Windows.Forms.TableLayoutPanel TLPanelSelection;
        private PalTLPCheckEdit PalCheckOutputMilestoneTasks;
        private PalTLPCheckEdit PalCheckOutputSubTasks;
        private PalTLPCheckEdit PalCheckOutputSummaryTasks;
        /// <summary>
        /// One checked combo box for each output row. Its items are filled at run time by
        /// SetDialogState.
        /// </summary>
        private PalCheckedComboBoxEdit PalComboCheckOutputMilestoneTaskColumns;
        private PalCheckedComboBoxEdit PalComboCheckOutputSubTaskColumns;
        private PalCheckedComboBoxEdit PalComboCheckOutputSummaryTaskColumns;
        internal PanelControl DXPanelSeparator3;
        private PalTLPCheckEdit PalCheckInputSubTasks;
        /// <summary>
        /// The second and third labels get their text from the first label in the constructor, so
        /// the designer text in these two is replaced at run time.
        /// </summary>
        internal PalTLPLabel PalTLPLabelForColumns3;
        internal PalTLPLabel PalTLPLabelForColumns2;
        internal PalTLPLabel PalTLPLabelForColumns;
        //-----------------------------------------------------------------------------------------
        private void InitializeComponent()
        {
            this.TableLayoutOuter = new System.Windows.Forms.TableLayoutPanel();
            this.PalGroupRemoveInputs = new PalGroupControl();
            this.TLPAddInputs = new System.Windows.Forms.TableLayoutPanel();
            this.PalCheckSkipManualDistributions = new PalTLPCheckEdit();
            this.PalCheckInputSubTasks = new PalTLPCheckEdit();
            this.PalGroupRemoveOutputs = new PalGroupControl();
            this.TLPanelSelection = new System.Windows.Forms.TableLayoutPanel();
            this.PalTLPLabelForColumns3 = new PalTLPLabel();
            this.PalTLPLabelForColumns2 = new PalTLPLabel();
            this.PalTLPLabelForColumns = new PalTLPLabel();
            this.PalComboCheckOutputMilestoneTaskColumns = new PalCheckedComboBoxEdit();
            this.PalComboCheckOutputSubTaskColumns = new PalCheckedComboBoxEdit();
            this.PalCheckOutputMilestoneTasks = new PalTLPCheckEdit();
            this.PalCheckOutputSubTasks = new PalTLPCheckEdit();
            this.PalCheckOutputSummaryTasks = new PalTLPCheckEdit();
            this.PalComboCheckOutputSummaryTaskColumns = new PalCheckedComboBoxEdit();
            this.DXPanelSeparator3 = new PanelControl();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelBottom)).BeginInit();
            this.DXPanelBottom.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelMain)).BeginInit();
            this.DXPanelMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelRoot)).BeginInit();
            this.DXPanelRoot.SuspendLayout();
            this.TableLayoutOuter.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PalGroupRemoveInputs)).BeginInit();
            this.PalGroupRemoveInputs.SuspendLayout();
            this.TLPAddInputs.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckSkipManualDistributions.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckInputSubTasks.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalGroupRemoveOutputs)).BeginInit();
            this.PalGroupRemoveOutputs.SuspendLayout();
            this.TLPanelSelection.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PalComboCheckOutputMilestoneTaskColumns.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalComboCheckOutputSubTaskColumns.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckOutputMilestoneTasks.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckOutputSubTasks.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckOutputSummaryTasks.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalComboCheckOutputSummaryTaskColumns.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelSeparator3)).BeginInit();
            this.SuspendLayout();
            // 
            // DXPanelBottom
            // 
            this.DXPanelBottom.Controls.Add(this.DXPanelSeparator3);
            this.DXPanelBottom.Location = new System.Drawing.Point(5, 209);
            this.DXPanelBottom.Margin = new System.Windows.Forms.Padding(6);
            this.DXPanelBottom.Size = new System.Drawing.Size(538, 24);
            this.DXPanelBottom.TabIndex = 22;
            this.DXPanelBottom.Controls.SetChildIndex(this.DXPanelSeparator3, 0);
            // 
            // DXPanelMain
            // 
            this.DXPanelMain.Controls.Add(this.TableLayoutOuter);
            this.DXPanelMain.Margin = new System.Windows.Forms.Padding(6);
            this.DXPanelMain.Size = new System.Drawing.Size(538, 199);
            // 
            // DXPanelRoot
            // 
            this.DXPanelRoot.Margin = new System.Windows.Forms.Padding(12);
            this.DXPanelRoot.Size = new System.Drawing.Size(548, 238);
            // 
            // TableLayoutOuter
            // 
            this.TableLayoutOuter.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.TableLayoutOuter.ColumnCount = 1;
            this.TableLayoutOuter.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.TableLayoutOuter.Controls.Add(this.PalGroupRemoveInputs, 0, 0);
            this.TableLayoutOuter.Controls.Add(this.PalGroupRemoveOutputs, 0, 1);
            this.TableLayoutOuter.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TableLayoutOuter.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize;
            this.TableLayoutOuter.Location = new System.Drawing.Point(0, 0);
            this.TableLayoutOuter.Name = "TableLayoutOuter";
            this.TableLayoutOuter.RowCount = 3;
            this.TableLayoutOuter.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutOuter.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutOuter.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutOuter.Size = new System.Drawing.Size(538, 199);
            this.TableLayoutOuter.TabIndex = 3;
            // 
            // PalGroupRemoveInputs
            // 
            this.PalGroupRemoveInputs.AutoSize = true;
            this.PalGroupRemoveInputs.Controls.Add(this.TLPAddInputs);
            this.PalGroupRemoveInputs.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText;
            this.PalGroupRemoveInputs.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalGroupRemoveInputs.Location = new System.Drawing.Point(0, 0);
            this.PalGroupRemoveInputs.Margin = new System.Windows.Forms.Padding(0);
            this.PalGroupRemoveInputs.Name = "PalGroupRemoveInputs";
            this.PalGroupRemoveInputs.Padding = new System.Windows.Forms.Padding(7, 5, 7, 5);
            this.PalGroupRemoveInputs.Size = new System.Drawing.Size(538, 62);
            this.PalGroupRemoveInputs.TabIndex = 4;
            this.PalGroupRemoveInputs.Text = "Remove Inputs";
            // 
            // TLPAddInputs
            // 
            this.TLPAddInputs.AutoSize = true;
            this.TLPAddInputs.ColumnCount = 2;
            this.TLPAddInputs.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TLPAddInputs.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TLPAddInputs.Controls.Add(this.PalCheckSkipManualDistributions, 1, 0);
            this.TLPAddInputs.Controls.Add(this.PalCheckInputSubTasks, 0, 0);
            this.TLPAddInputs.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TLPAddInputs.Location = new System.Drawing.Point(9, 28);
            this.TLPAddInputs.Name = "TLPAddInputs";
            this.TLPAddInputs.RowCount = 1;
            this.TLPAddInputs.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPAddInputs.Size = new System.Drawing.Size(520, 27);
            this.TLPAddInputs.TabIndex = 5;
            // 
            // PalCheckSkipManualDistributions
            // 
            this.PalCheckSkipManualDistributions.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalCheckSkipManualDistributions.Location = new System.Drawing.Point(260, 4);
            this.PalCheckSkipManualDistributions.Margin = new System.Windows.Forms.Padding(0, 4, 3, 3);
            this.PalCheckSkipManualDistributions.Name = "PalCheckSkipManualDistributions";
            this.PalCheckSkipManualDistributions.Properties.Caption = "S&kip Manual Distributions";
            this.PalCheckSkipManualDistributions.Size = new System.Drawing.Size(257, 20);
            this.PalCheckSkipManualDistributions.TabIndex = 7;
            // 
            // PalCheckInputSubTasks
            // 
            this.PalCheckInputSubTasks.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalCheckInputSubTasks.Location = new System.Drawing.Point(0, 4);
            this.PalCheckInputSubTasks.Margin = new System.Windows.Forms.Padding(0, 4, 3, 3);
            this.PalCheckInputSubTasks.Name = "PalCheckInputSubTasks";
            this.PalCheckInputSubTasks.Properties.Caption = "From Tasks Under &Duration Column";
            this.PalCheckInputSubTasks.Size = new System.Drawing.Size(257, 20);
            this.PalCheckInputSubTasks.TabIndex = 6;
            this.PalCheckInputSubTasks.CheckedChanged += new System.EventHandler(this.PalCheckDistributionType_CheckedChanged);
            // 
            // PalGroupRemoveOutputs
            // 
            this.PalGroupRemoveOutputs.AutoSize = true;
            this.PalGroupRemoveOutputs.Controls.Add(this.TLPanelSelection);
            this.PalGroupRemoveOutputs.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText;
            this.PalGroupRemoveOutputs.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalGroupRemoveOutputs.Location = new System.Drawing.Point(0, 72);
            this.PalGroupRemoveOutputs.Margin = new System.Windows.Forms.Padding(0, 10, 0, 0);
            this.PalGroupRemoveOutputs.Name = "PalGroupRemoveOutputs";
            this.PalGroupRemoveOutputs.Padding = new System.Windows.Forms.Padding(7, 5, 7, 5);
            this.PalGroupRemoveOutputs.Size = new System.Drawing.Size(538, 116);
            this.PalGroupRemoveOutputs.TabIndex = 8;
            this.PalGroupRemoveOutputs.Text = "Remove Outputs";
            // 
            // TLPanelSelection
            // 
            this.TLPanelSelection.AutoSize = true;
            this.TLPanelSelection.ColumnCount = 3;
            this.TLPanelSelection.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25F));
            this.TLPanelSelection.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25F));
            this.TLPanelSelection.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TLPanelSelection.Controls.Add(this.PalTLPLabelForColumns3, 1, 2);
            this.TLPanelSelection.Controls.Add(this.PalTLPLabelForColumns2, 1, 1);
            this.TLPanelSelection.Controls.Add(this.PalTLPLabelForColumns, 1, 0);
            this.TLPanelSelection.Controls.Add(this.PalComboCheckOutputMilestoneTaskColumns, 2, 2);
            this.TLPanelSelection.Controls.Add(this.PalComboCheckOutputSubTaskColumns, 2, 1);
            this.TLPanelSelection.Controls.Add(this.PalCheckOutputMilestoneTasks, 0, 2);
            this.TLPanelSelection.Controls.Add(this.PalCheckOutputSubTasks, 0, 1);
            this.TLPanelSelection.Controls.Add(this.PalCheckOutputSummaryTasks, 0, 0);
            this.TLPanelSelection.Controls.Add(this.PalComboCheckOutputSummaryTaskColumns, 2, 0);
            this.TLPanelSelection.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TLPanelSelection.Location = new System.Drawing.Point(9, 28);
            this.TLPanelSelection.Name = "TLPanelSelection";
            this.TLPanelSelection.RowCount = 3;
            this.TLPanelSelection.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPanelSelection.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPanelSelection.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TLPanelSelection.Size = new System.Drawing.Size(520, 81);
            this.TLPanelSelection.TabIndex = 9;
            // 
            // PalTLPLabelForColumns3
            // 
            this.PalTLPLabelForColumns3.AutoSizeMode = LabelAutoSizeMode.Horizontal;
            this.PalTLPLabelForColumns3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalTLPLabelForColumns3.Location = new System.Drawing.Point(133, 60);
            this.PalTLPLabelForColumns3.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            this.PalTLPLabelForColumns3.Name = "PalTLPLabelForColumns3";
            this.PalTLPLabelForColumns3.Size = new System.Drawing.Size(124, 18);
            this.PalTLPLabelForColumns3.TabIndex = 19;
            this.PalTLPLabelForColumns3.Text = "For Columns";
            this.PalTLPLabelForColumns3.UseMnemonic = false;
            // 
            // PalTLPLabelForColumns2
            // 
            this.PalTLPLabelForColumns2.AutoSizeMode = LabelAutoSizeMode.Horizontal;
            this.PalTLPLabelForColumns2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalTLPLabelForColumns2.Location = new System.Drawing.Point(133, 33);
            this.PalTLPLabelForColumns2.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            this.PalTLPLabelForColumns2.Name = "PalTLPLabelForColumns2";
            this.PalTLPLabelForColumns2.Size = new System.Drawing.Size(124, 18);
            this.PalTLPLabelForColumns2.TabIndex = 15;
            this.PalTLPLabelForColumns2.Text = "For Columns";
            this.PalTLPLabelForColumns2.UseMnemonic = false;
            // 
            // PalTLPLabelForColumns
            // 
            this.PalTLPLabelForColumns.AutoSizeMode = LabelAutoSizeMode.Horizontal;
            this.PalTLPLabelForColumns.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalTLPLabelForColumns.Location = new System.Drawing.Point(133, 6);
            this.PalTLPLabelForColumns.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            this.PalTLPLabelForColumns.Name = "PalTLPLabelForColumns";
            this.PalTLPLabelForColumns.Size = new System.Drawing.Size(124, 18);
            this.PalTLPLabelForColumns.TabIndex = 11;
            this.PalTLPLabelForColumns.Text = "For Columns";
            this.PalTLPLabelForColumns.UseMnemonic = false;
            // 
            // PalComboCheckOutputMilestoneTaskColumns
            // 
            this.PalComboCheckOutputMilestoneTaskColumns.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalComboCheckOutputMilestoneTaskColumns.Location = new System.Drawing.Point(263, 57);
            this.PalComboCheckOutputMilestoneTaskColumns.MaxItemsChecked = 0;
            this.PalComboCheckOutputMilestoneTaskColumns.MinItemsChecked = 0;
            this.PalComboCheckOutputMilestoneTaskColumns.Name = "PalComboCheckOutputMilestoneTaskColumns";
            this.PalComboCheckOutputMilestoneTaskColumns.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PalComboCheckOutputMilestoneTaskColumns.Size = new System.Drawing.Size(254, 20);
            this.PalComboCheckOutputMilestoneTaskColumns.TabIndex = 20;
            // 
            // PalComboCheckOutputSubTaskColumns
            // 
            this.PalComboCheckOutputSubTaskColumns.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalComboCheckOutputSubTaskColumns.Location = new System.Drawing.Point(263, 30);
            this.PalComboCheckOutputSubTaskColumns.MaxItemsChecked = 0;
            this.PalComboCheckOutputSubTaskColumns.MinItemsChecked = 0;
            this.PalComboCheckOutputSubTaskColumns.Name = "PalComboCheckOutputSubTaskColumns";
            this.PalComboCheckOutputSubTaskColumns.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PalComboCheckOutputSubTaskColumns.Size = new System.Drawing.Size(254, 20);
            this.PalComboCheckOutputSubTaskColumns.TabIndex = 16;
            // 
            // PalCheckOutputMilestoneTasks
            // 
            this.PalCheckOutputMilestoneTasks.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalCheckOutputMilestoneTasks.Location = new System.Drawing.Point(0, 58);
            this.PalCheckOutputMilestoneTasks.Margin = new System.Windows.Forms.Padding(0, 4, 3, 3);
            this.PalCheckOutputMilestoneTasks.Name = "PalCheckOutputMilestoneTasks";
            this.PalCheckOutputMilestoneTasks.Properties.Caption = "From Milestone T&asks";
            this.PalCheckOutputMilestoneTasks.Size = new System.Drawing.Size(127, 20);
            this.PalCheckOutputMilestoneTasks.TabIndex = 18;
            this.PalCheckOutputMilestoneTasks.CheckedChanged += new System.EventHandler(this.PalCheckOutputMilestoneTasks_CheckedChanged);
            // 
            // PalCheckOutputSubTasks
            // 
            this.PalCheckOutputSubTasks.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalCheckOutputSubTasks.Location = new System.Drawing.Point(0, 31);
            this.PalCheckOutputSubTasks.Margin = new System.Windows.Forms.Padding(0, 4, 3, 3);
            this.PalCheckOutputSubTasks.Name = "PalCheckOutputSubTasks";
            this.PalCheckOutputSubTasks.Properties.Caption = "From &Tasks";
            this.PalCheckOutputSubTasks.Size = new System.Drawing.Size(127, 20);
            this.PalCheckOutputSubTasks.TabIndex = 14;
            this.PalCheckOutputSubTasks.CheckedChanged += new System.EventHandler(this.PalCheckOutputSubTasks_CheckedChanged);
            // 
            // PalCheckOutputSummaryTasks
            // 
            this.PalCheckOutputSummaryTasks.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalCheckOutputSummaryTasks.Location = new System.Drawing.Point(0, 4);
            this.PalCheckOutputSummaryTasks.Margin = new System.Windows.Forms.Padding(0, 4, 3, 3);
            this.PalCheckOutputSummaryTasks.Name = "PalCheckOutputSummaryTasks";
            this.PalCheckOutputSummaryTasks.Properties.Caption = "From &Summary Tasks";
            this.PalCheckOutputSummaryTasks.Size = new System.Drawing.Size(127, 20);
            this.PalCheckOutputSummaryTasks.TabIndex = 10;
            this.PalCheckOutputSummaryTasks.CheckedChanged += new System.EventHandler(this.PalCheckOutputSummaryTasks_CheckedChanged);
            // 
            // PalComboCheckOutputSummaryTaskColumns
            // 
            this.PalComboCheckOutputSummaryTaskColumns.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PalComboCheckOutputSummaryTaskColumns.Location = new System.Drawing.Point(263, 3);
            this.PalComboCheckOutputSummaryTaskColumns.MaxItemsChecked = 0;
            this.PalComboCheckOutputSummaryTaskColumns.MinItemsChecked = 0;
            this.PalComboCheckOutputSummaryTaskColumns.Name = "PalComboCheckOutputSummaryTaskColumns";
            this.PalComboCheckOutputSummaryTaskColumns.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PalComboCheckOutputSummaryTaskColumns.Size = new System.Drawing.Size(254, 20);
            this.PalComboCheckOutputSummaryTaskColumns.TabIndex = 12;
            // 
            // DXPanelSeparator3
            // 
            this.DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.DXPanelSeparator3.Dock = System.Windows.Forms.DockStyle.Left;
            this.DXPanelSeparator3.Location = new System.Drawing.Point(24, 0);
            this.DXPanelSeparator3.Name = "DXPanelSeparator3";
            this.DXPanelSeparator3.Size = new System.Drawing.Size(4, 24);
            this.DXPanelSeparator3.TabIndex = 24;
            // 
            // SRAClearModelDialog
            // 
            this.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace;
            this.Appearance.Options.UseBackColor = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(548, 238);
            this.Location = new System.Drawing.Point(0, 0);
            this.Margin = new System.Windows.Forms.Padding(12);
            this.Name = "SRAClearModelDialog";
            this.Text = "Clear Model";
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
            ((System.ComponentModel.ISupportInitialize)(this.PalGroupRemoveInputs)).EndInit();
            this.PalGroupRemoveInputs.ResumeLayout(false);
            this.PalGroupRemoveInputs.PerformLayout();
            this.TLPAddInputs.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckSkipManualDistributions.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckInputSubTasks.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalGroupRemoveOutputs)).EndInit();
            this.PalGroupRemoveOutputs.ResumeLayout(false);
            this.PalGroupRemoveOutputs.PerformLayout();
            this.TLPanelSelection.ResumeLayout(false);
            this.TLPanelSelection.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PalComboCheckOutputMilestoneTaskColumns.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalComboCheckOutputSubTaskColumns.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckOutputMilestoneTasks.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckOutputSubTasks.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalCheckOutputSummaryTasks.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PalComboCheckOutputSummaryTaskColumns.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DXPanelSeparator3)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        //=========================================================================================
        #endregion
    }
}
