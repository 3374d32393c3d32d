/*
 * Builds the options dialog for the probabilistic Gantt report and moves values between its
 * editors and a ReportSettings object. The constructor fills the editors with fixed choices and
 * defaults, then localizes the captions. Callers push saved settings in with SetDialogState and
 * read the user's choices back with GetDialogState. UpdateDialog works out which critical-index
 * controls are enabled from the two check boxes and the critical-path flag. The m_PreventEvents
 * flag, which SetDialogState also uses, stops UpdateDialog from running in the middle of an
 * update. OK closes the dialog only when the numeric editors pass validation.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using Galvator.DT.Core;
using Galvator.DT.CoreUI;
using Galvator.Risk.Main;
using Galvator.DT.Reporting;
using Galvator.DT.Reporting.DataProcessing;

namespace Galvator.Risk.SRA.Forms {
    /// <summary>
    /// Dialog allowing the user to set the options of the probabilistic Gantt report
    /// </summary>
    internal partial class SRAProbabilisticReportOptionsDialog : SRABaseDialog, ISRAProbabilisticReportOptionsDialog {

        #region Construction

        public SRAProbabilisticReportOptionsDialog(RiskContext p_Context, bool p_IncludeCriticalPathOptions)
            : base(p_Context) {
            InitializeComponent();
            // The flag is stored before InitializeControls runs, so any later UpdateDialog call
            // sees the caller's choice about critical-path options.
            m_EnableCriticalPathOptions = p_IncludeCriticalPathOptions;

            InitializeControls();

            LocalizeControls();
        }

        private void InitializeControls() {

            // The items are shown as percent text, but the editor's manager reads and writes
            // fractions. For example, the default written below is 0.05, which matches the "5%"
            // item.
            PalComboEditStartPercentile.Properties.Items.AddRange(new object[] { "1%", "5%", "10%", "25%", "50%"});
            PalComboEditStartPercentile.Manager().ConfigureDoubleField(Context, DXLabelControlStartPercentile, TextManagerPercentSupport.AllowPercentDefaultNonPercent, 0, 1, false, false, Double.NaN, Double.NaN);
            PalComboEditStartPercentile.Manager().WriteDoubleToControl(0.05);

            // Only Median and Mean are offered, and Median is preselected through its integer
            // value, because SelectedEnum holds an int.
            PalEnumStartMid.ConfigureLocalizedEnumItems(Context, DistributionStatistic.Median, DistributionStatistic.Mean);
            PalEnumStartMid.SelectedEnum = Convert.ToInt32(DistributionStatistic.Median);

            PalComboEditFinishPercentile.Properties.Items.AddRange(new object[] { "50%", "75%", "90%", "95%", "99%" });
            PalComboEditFinishPercentile.Manager().ConfigureDoubleField(Context, DXLabelControlStartPercentile, TextManagerPercentSupport.AllowPercentDefaultNonPercent, 0, 1, false, false, Double.NaN, Double.NaN);
            PalComboEditFinishPercentile.Manager().WriteDoubleToControl(0.95);
            PalEnumFinishMid.ConfigureLocalizedEnumItems(Context, DistributionStatistic.Median, DistributionStatistic.Mean);
            PalEnumFinishMid.SelectedEnum = Convert.ToInt32(DistributionStatistic.Median);

            // Both boxes are checked before their CheckStateChanged handlers are attached further
            // down, so these defaults do not trigger UpdateDialog.
            DXCheckEditDisplayCriticalIndex.Checked = true;
            DXCheckEditHighlightTask.Checked = true;
            PalComboEditCriticalIndexLimit.Properties.Items.AddRange(new object[] { "50%", "75%", "90%", "95%", "99%" });
            PalComboEditCriticalIndexLimit.Manager().ConfigureDoubleField(Context, DXCheckEditHighlightTask, TextManagerPercentSupport.AllowPercentDefaultNonPercent, 0, 1, false, false, Double.NaN, Double.NaN);
            PalComboEditCriticalIndexLimit.Manager().WriteDoubleToControl(0.95);       
            
            // The simulation picker lists 1 through the completed-simulation count. For example, 3
            // completed runs give items 1, 2 and 3 with the first selected. With only one run the
            // picker is disabled, since there is nothing else to choose.
            int completedSimulationCount = Context.SimulationResults.NumCompletedSimulations;
            PalComboEditSimulationResult.Properties.Items.AddRange(Enumerable.Range(1, completedSimulationCount).ToArray());
            PalComboEditSimulationResult.SelectedIndex = 0;
            PalComboEditSimulationResult.Manager().ConfigureIntegerField(Context, DXLabelControlReportResultsSimulation, 1, completedSimulationCount);
            PalComboEditSimulationResult.Enabled = completedSimulationCount > 1;

            PalRadioGroupReportPlacement.SelectedIndex = 0;

            DXCheckEditDisplayCriticalIndex.CheckStateChanged += DXCheckEditDisplayCriticalIndex_CheckStateChanged;
            DXCheckEditHighlightTask.CheckStateChanged += DXCheckEditHighlightTask_CheckStateChanged;

            // The defaults drop-down menu holds two items. Each item only raises one of the public
            // events declared at the end of the class.
            var defaultsPopupMenu = new DevExpress.Utils.Menu.DXPopupMenu {
                Items = {
                    new DevExpress.Utils.Menu.DXMenuItem(Context.CommonString(CommonString.SetAsDefaults),
                        DXMenuItemSetDefaults_Click),
                    new DevExpress.Utils.Menu.DXMenuItem(Context.CommonString(CommonString.ResetToDefaults),
                        DXMenuItemResetDefaults_Click)
                }
            };
            InitializeStandardDropDownButton(DXDropDownButtonDefaults, StandardDropDownButton.Settings, defaultsPopupMenu);
        }

        /// <summary>
        /// Any change to either check box recomputes the enabled states through UpdateDialog.
        /// </summary>
        private void DXCheckEditDisplayCriticalIndex_CheckStateChanged(object sender, System.EventArgs e)
        {
            UpdateDialog();
        }

        private void DXCheckEditHighlightTask_CheckStateChanged(object sender, System.EventArgs e)
        {
            UpdateDialog();
        }

        private void LocalizeControls() {
            Localizer.SetWindowCaption(null, null, null, null);
            Localizer.SetControlText(PalGroupControlStartDatesStatistics, null, null, null, null, null);
            Localizer.SetControlText(DXLabelControlStartPercentile, null, null, null, null, null);
            Localizer.SetControlText(DXLabelControlStartMid, null, null, null, null, null);
            Localizer.SetControlText(PalGroupControlFinishDatesStatistics, null, null, null, null, null);
            Localizer.SetControlText(DXLabelControlFinishPercentile, null, null, null, null, null);
            Localizer.SetControlText(DXLabelControlFinishMid, null, null, null, null, null);
            Localizer.SetControlText(PalGroupControlOptions, null, null, null, null, null);
            Localizer.SetControlText(DXCheckEditDisplayCriticalIndex, null, null, null, null, null);
            Localizer.SetControlText(DXCheckEditHighlightTask, null, null, null, null, null);
            Localizer.SetControlText(DXLabelControlReportResultsSimulation, null, null, null, null, null);
            Localizer.SetControlText(this.palGroupControlReportPlacement, null, null, null, null, null);
            // The keys are listed in the same order as the designer's radio items. Index 0 is the
            // new workbook and index 1 is the active workbook, which is the mapping GetDialogState
            // and SetDialogState rely on.
            Localizer.SetRadioButtonItems(this.PalRadioGroupReportPlacement, new List<string> {
                    "NewWorkbook",
                    "NewWorksheetinActiveWorkbook"
                });
        }

        /// <summary>
        /// Applies the dependency chain: critical-path flag, then Display Critical Index, then
        /// Highlight, then the limit editor. For example, with the flag off, both check boxes end
        /// up disabled, Highlight is unchecked and the limit editor is disabled.
        /// </summary>
        private void UpdateDialog()
        {
            // Unchecking Highlight inside this method raises CheckStateChanged again. This guard
            // makes that nested call return at once, and it also skips the work while
            // SetDialogState is writing values.
            if (m_PreventEvents)
            { 
                return; 
            }
            try {
                m_PreventEvents = true;
                DXCheckEditDisplayCriticalIndex.Enabled = m_EnableCriticalPathOptions;
                DXCheckEditHighlightTask.Enabled = DXCheckEditDisplayCriticalIndex.Checked && m_EnableCriticalPathOptions;
                if (!DXCheckEditHighlightTask.Enabled) {
                    // A disabled Highlight box is forced off, so its checked state never outlives
                    // the option it depends on.
                    DXCheckEditHighlightTask.Checked = false;
                }
                PalComboEditCriticalIndexLimit.Enabled = DXCheckEditHighlightTask.Checked &&  DXCheckEditHighlightTask.Enabled;
            }
            finally {
                m_PreventEvents = false;
            }
        }

        private bool ValidateDialog() {

            if (!PalComboEditStartPercentile.Manager().ValidateInteractive("", null, TextManagerComparisonCriteria.None, null, null)) { return false; }
            if (!PalComboEditFinishPercentile.Manager().ValidateInteractive("", null, TextManagerComparisonCriteria.None, null, null)) { return false; }
            // The critical-index limit is checked only while its editor is enabled, so a value
            // left over from a disabled option cannot block OK.
            if (PalComboEditCriticalIndexLimit.Enabled && !PalComboEditCriticalIndexLimit.Manager().ValidateInteractive("", null, TextManagerComparisonCriteria.None, null, null)) { return false; }
            if (!PalComboEditSimulationResult.Manager().ValidateInteractive("", null, TextManagerComparisonCriteria.None, null, null)) { return false; }

            return true;
        }

        #endregion Construction

        #region ISRAProbabilisticReportOptionsDialog Members

        /// <summary>
        /// Writes into the caller's ReportSettings through the ref parameter.
        /// HighlightCriticalIndexValue is assigned only when highlighting is enabled and checked;
        /// otherwise the value already in the object is kept.
        /// </summary>
        public void GetDialogState(ref ReportSettings p_ReportSettings) {
            p_ReportSettings.StartDatesPercentile = PalComboEditStartPercentile.Manager().ReadDoubleFromControl();
            p_ReportSettings.StartDatesStatistic = (DistributionStatistic)PalEnumStartMid.SelectedEnum;

            p_ReportSettings.FinishDatesPercentile = PalComboEditFinishPercentile.Manager().ReadDoubleFromControl();
            p_ReportSettings.FinishDatesStatistic = (DistributionStatistic)PalEnumFinishMid.SelectedEnum;
            // Display Critical Index is reported as off whenever critical-path options are
            // disabled, whatever the box shows.
            p_ReportSettings.DisplayCriticalIndex = DXCheckEditDisplayCriticalIndex.Checked && m_EnableCriticalPathOptions;
            if (DXCheckEditHighlightTask.Enabled) {
                p_ReportSettings.HighlightCriticalTasksWithCriticalIndexGT = DXCheckEditHighlightTask.Checked;
                if (DXCheckEditHighlightTask.Checked) {
                    p_ReportSettings.HighlightCriticalIndexValue = PalComboEditCriticalIndexLimit.Manager().ReadDoubleFromControl();
                }
            }
            else {
                p_ReportSettings.HighlightCriticalTasksWithCriticalIndexGT = false;
            }

            p_ReportSettings.SimulationResultIndex = PalComboEditSimulationResult.Manager().ReadIntegerFromControl();
            // Only radio index 0 maps to NewWorkbook; any other index is read as ActiveWorkbook.
            p_ReportSettings.ReportPlacement = PalRadioGroupReportPlacement.SelectedIndex == 0 ?  ReportExcelWorkbookType.NewWorkbook : ReportExcelWorkbookType.ActiveWorkbook;
        }

        /// <summary>
        /// Sets every editor with events suppressed. It then calls UpdateDialog once, after the
        /// flag is cleared, so the enabled states follow the final values.
        /// </summary>
        public void SetDialogState(ReportSettings p_ReportSettings) {
            try
            {
                m_PreventEvents = true;
                PalComboEditStartPercentile.Manager().WriteDoubleToControl(p_ReportSettings.StartDatesPercentile);
                PalEnumStartMid.SelectedEnum = (int)p_ReportSettings.StartDatesStatistic;

                PalComboEditFinishPercentile.Manager().WriteDoubleToControl(p_ReportSettings.FinishDatesPercentile);
                PalEnumFinishMid.SelectedEnum = (int)p_ReportSettings.FinishDatesStatistic;

                DXCheckEditDisplayCriticalIndex.Checked = p_ReportSettings.DisplayCriticalIndex && m_EnableCriticalPathOptions;
                // Highlight is tied to the stored DisplayCriticalIndex rather than to the check
                // box set just above. UpdateDialog later clears Highlight if its box ends up
                // disabled.
                DXCheckEditHighlightTask.Checked = p_ReportSettings.HighlightCriticalTasksWithCriticalIndexGT && p_ReportSettings.DisplayCriticalIndex;
                PalComboEditCriticalIndexLimit.Manager().WriteDoubleToControl(p_ReportSettings.HighlightCriticalIndexValue);

                // A stored simulation index greater than the number of completed runs falls back
                // to 1. For example, a stored 5 with 3 completed runs shows 1.
                if (Context.SimulationResults.NumCompletedSimulations >= p_ReportSettings.SimulationResultIndex)
                {
                    PalComboEditSimulationResult.Manager().WriteIntegerToControl(p_ReportSettings.SimulationResultIndex);
                }
                else
                {
                    PalComboEditSimulationResult.Manager().WriteIntegerToControl(1);
                }
                 
                PalRadioGroupReportPlacement.SelectedIndex = p_ReportSettings.ReportPlacement == ReportExcelWorkbookType.ActiveWorkbook ? 1 : 0;
            }
            finally
            {
                m_PreventEvents = false;
            }
            UpdateDialog();
        }

        #endregion ISRAProbabilisticReportOptionsDialog Members

        #region Overrides

        /// <summary>
        /// The base handler runs first, and its DialogResult is then overwritten. DialogResult.None
        /// keeps the modal dialog open after a failed validation.
        /// </summary>
        protected override void OnOKClick(object sender, EventArgs e) {
            base.OnOKClick(sender, e);
            DialogResult = ValidateDialog() ? DialogResult.OK : DialogResult.None;
        }

        #endregion Overrides

        #region Private Data Members

        /// <summary>
        /// This flag is true only inside UpdateDialog or SetDialogState, and it is reset in a
        /// finally block in both places.
        /// </summary>
        private bool m_PreventEvents;
        private bool m_EnableCriticalPathOptions;

        #endregion Private Data Members

        public event EventHandler SetAsDefaults;
        /// <summary>
        /// The SetAsDefaults event is raised only when Validate returns true.
        /// </summary>
        private void DXMenuItemSetDefaults_Click(object sender, EventArgs e) {
            if (!Validate()) { return; }
            this.SetAsDefaults?.Invoke(sender, e);
        }
        
        public event EventHandler ResetToDefaults;
        private void DXMenuItemResetDefaults_Click(object sender, EventArgs e) {
            // The ResetToDefaults event is raised without any validation.
            this.ResetToDefaults?.Invoke(sender, e);
        }

        protected override void OnHelpClick(object sender, EventArgs e) {
            Context.DisplayHelp(HelpContext.SRA_ProbabilisticGanttDataReport);
        }

    }
}
