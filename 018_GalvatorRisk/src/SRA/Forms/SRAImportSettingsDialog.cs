using System;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils.Menu;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using Galvator.DT.CoreUI;
using Galvator.Risk.Main;
using Galvator.Risk.Reporting.Util;
using Galvator.Risk.Schedule;

namespace Galvator.Risk.SRA.Forms
{
    /// <summary>
    /// Displays options for running a Schedule Risk Analysis
    /// </summary>
    internal partial class SRAImportSettingsDialog : SRABaseDialog, ISRAImportSettingsDialog
    {
        #region Private Fields

        /// <summary>
        /// Indicates whether changes to the UI should be ignored.
        /// </summary>
        private bool m_PreventEvents;

        /// <summary>
        /// Variable to hold the SRASettings object.
        /// </summary>
        private SRASettings m_Settings;

        #endregion Private Fields

        #region Events

        /// <summary>
        /// Event used to invoke the external schedule settings dialog
        /// </summary>
        public event EventHandler DisplayScheduleSettingsDialog;

        #endregion Events

        #region Constructors

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="p_Context">Risk Context</param>
        /// <param name="p_Settings">SRA settings object</param>
        internal SRAImportSettingsDialog(RiskContext p_Context, SRASettings p_Settings)
            : base(p_Context)
        {
            // InitializeComponent must run first, since every control used below is created there.
            InitializeComponent();
            m_Settings = p_Settings;
            Localizer.SetWindowCaption();
            Localizer.SetControlText(DXLabelFile);
            Localizer.SetControlText(DXCheckPerformAuditScan);
            Localizer.SetControlText(DXLabelApplicationType);
            Localizer.SetControlText(PalGroupControlDestination);

            // The item order must match the SchedulePlacement values, because SetDialogState and
            // GetDialogState cast between the enum and SelectedIndex.
            DXComboSchedulePlacement.Properties.Items.Clear();
            DXComboSchedulePlacement.Properties.Items.Add(Utility.LocalizeEnumType(Context, SchedulePlacement.ActiveWorkbook));
            DXComboSchedulePlacement.Properties.Items.Add(Utility.LocalizeEnumType(Context, SchedulePlacement.NewWorkbook));
            // Hiding the text editor limits the combo to the listed items, so SelectedIndex stays
            // within the enum range.
            DXComboSchedulePlacement.Properties.TextEditStyle = TextEditStyles.HideTextEditor;

            
            InitializeStandardDropDownButton(DXDropDownButtonSettings, StandardDropDownButton.Settings);

            PalScheduleSelector.ButtonCaption = Localizer.MiscText("BrowseButton");
            PalScheduleSelector.FileDialogTitle = Localizer.MiscText("OpenFileDialogTitle");
            PalScheduleSelector.FileFilter = Localizer.MiscText("FileFilter");
        }

        #endregion Constructors

        #region Public Methods

        /// <summary>
        /// Update the dialog to reflect changes to the currently displayed settings.
        /// </summary>
        public void UpdateDialog()
        {
            // Returning here stops re-entry while SetDialogState is filling controls whose change
            // events call back into this method.
            if (m_PreventEvents)
                return;
            try
            {
                m_PreventEvents = true;
            }
            finally
            {
                // The flag is cleared in finally so an exception cannot leave later UI updates
                // suppressed.
                m_PreventEvents = false;
            }
        }

        /// <summary>
        /// Validates the dialog contents.  If invalid an appropriate warning will be displayed,
        /// and the corresponding control will receive focus.
        /// </summary>
        /// <returns>True if the dialog contents are valid.</returns>
        private bool Validate()
        {
            // The file check runs first; on failure the selector shows its own warning and no
            // critical-path query follows.
            if (!PalScheduleSelector.Validate(Context))
                return false;

            //Because of the way CPI and TV3 get last updated, we need the user to be made aware if they remove the CPI setting
            //This will prevent them from getting caught off guard.
            var calcCpiOff = !m_Settings.CalculateCriticalPath && m_Settings.TaskTableSettings?.Columns?
                .Count(x => x.ColumnName == ColumnNames.CriticalPathIndicator && x.Visible) > 0;
            // Each flag is true only when critical-path calculation is off and the matching column
            // is visible; a null settings table or column list leaves it false.
            var calcCpcOff = !m_Settings.CalculateCriticalPath && m_Settings.TaskTableSettings?.Columns?
                .Count(x => x.ColumnName == ColumnNames.CriticalPathII && x.Visible) > 0;
            // One query covers both visible columns, so the user answers once; answering No keeps
            // the dialog open.
            if (!m_Settings.CalculateCriticalPath && (calcCpcOff || calcCpiOff ))
            {
                if (calcCpcOff && calcCpiOff)
                {
                    if(!Context.DisplayAppYesNoQuery(Localizer.Message("CriticalPathIndexCalculationDisabledBothColumns"), DisplayAlertsOffQueryAction.ReturnFalse))
                        return false;
                }
                else if (calcCpcOff)
                {
                    if (!Context.DisplayAppYesNoQuery(Localizer.Message("CriticalPathIndexCalculationDisabledCriticalIndexColumn"), DisplayAlertsOffQueryAction.ReturnFalse))
                        return false;
                }
                else
                {
                    if (!Context.DisplayAppYesNoQuery(Localizer.Message("CriticalPathIndexCalculationDisabledCriticalPathColumn"), DisplayAlertsOffQueryAction.ReturnFalse))
                        return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Initialize dialog state.
        /// </summary>
        public void SetDialogState(SRAImportSettings p_ImportSettings)
        {
            try
            {
                // Events are suppressed while controls are loaded, so the text and check changes
                // do not each trigger an update.
                m_PreventEvents = true;
                PalScheduleSelector.Text = p_ImportSettings.FileLocation;
                DXCheckPerformAuditScan.Checked = p_ImportSettings.PerformAuditScan;
                // The cast relies on the combo order set in the constructor, where ActiveWorkbook
                // is item 0 and NewWorkbook is item 1.
                DXComboSchedulePlacement.SelectedIndex = (int) p_ImportSettings.SchedulePlacement;
            }
            finally
            {
                m_PreventEvents = false;
                // Runs after the flag is cleared so the dialog is refreshed once with the final
                // loaded state.
                UpdateDialog();
            }
        }

        /// <summary>
        /// Add dialog state to the given SRA Import Settings.
        /// </summary>
        public void GetDialogState(ref SRAImportSettings p_ImportSettings)
        {
            p_ImportSettings.FileLocation = PalScheduleSelector.Text;
            p_ImportSettings.PerformAuditScan = DXCheckPerformAuditScan.Checked;
            // If nothing is selected, SelectedIndex is -1 and the cast yields a value outside the
            // defined placements.
            p_ImportSettings.SchedulePlacement = (SchedulePlacement)DXComboSchedulePlacement.SelectedIndex;
        }

        #endregion Public Methods

        #region Protected Methods

        /// <summary>
        /// Displays help for this dialog.
        /// </summary>
        protected override void OnHelpClick(object sender, EventArgs e)
        {
            Context.DisplayHelp(HelpContext.SRA_ImportSettingsDialog);
        }

        /// <summary>
        /// Validates all changes causing the dialog to exit if they are valid.
        /// </summary>
        protected override void OnOKClick(object sender, EventArgs e)
        {
            // DialogResult.None keeps the form open when validation fails or the user declines a
            // warning.
            DialogResult = Validate() ? DialogResult.OK : DialogResult.None;
        }

        #endregion Protected Methods

        #region Private Methods

        /// <summary>
        /// Handler for the Schedule Settings menu item.
        /// </summary>
        private void ScheduleSettings_Click(object sender, EventArgs e)
        {
            DisplayScheduleSettingsDialog?.Invoke(sender, e);
        }

        #endregion Private Methods

        #region Event Handler Methods

        private void DXCheckPerformAuditScan_CheckedChanged(object sender, EventArgs e)
        {
            UpdateDialog();
        }

        private void DXDropDownButtonSettings_ShowDropDownControl(object sender, ShowDropDownControlEventArgs e)
        {
            DropDownButton button = (DropDownButton)sender;
            DXPopupMenu menu = (DXPopupMenu)button.DropDownControl;
            // The menu is cleared and rebuilt on every open, so items do not pile up across
            // repeated clicks.
            menu.Items.Clear();

            DXPopupMenuUtil.AddMenuItem(menu, Localizer.MenuItemText(button, "ScheduleSettings"), ScheduleSettings_Click, true, false);
        }

        private void PalScheduleSelector_TextChanged(object sender, EventArgs e)
        {
            UpdateDialog();
        }

        #endregion Event Handler Methods
    }
}
