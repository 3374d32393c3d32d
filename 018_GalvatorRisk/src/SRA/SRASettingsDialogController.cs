/*
 * Shows the SRA settings dialog on a chosen start tab and records telemetry about what the user
 * changed. After OK, DisplayDialog reads the task table's visible columns, grouped columns and row
 * grouping options. It then has GetDialogState copy the view into m_Settings and compares those
 * values with the new ones. The set-as-defaults and reset-to-defaults handlers use separate
 * SRASettings objects built from the same m_SRAMain.
 */
using Galvator.DT.XLUtil;
using Galvator.Risk.Main;
using Galvator.Risk.SRA.Forms;
using Galvator.Risk.Schedule;
using System.Linq;
using System.Windows.Forms;

namespace Galvator.Risk.SRA
{
    internal partial class SRASettingsDialogController : AddinModalDialogController
    {
        private readonly ISRASettingsDialog m_View;
        private SRASettings m_Settings;

        /// <summary>
        /// By default the dialog opens on the General tab in import or reimport mode. Returns true
        /// only when the user pressed OK.
        /// </summary>
        internal static bool Display(RiskContext p_Context, SRASettings p_Settings, ScheduleType p_ScheduleType, SRASettingsDialogTab p_ActiveTab = SRASettingsDialogTab.General, bool p_IsImportReimportMode = true)
        {
            using (SRASettingsDialog l_View = new SRASettingsDialog(p_Context, p_IsImportReimportMode, p_ActiveTab))
            {
                SRASettingsDialogController l_NewModelDefinitionDialog = new SRASettingsDialogController(p_Context, l_View, p_Settings, p_ScheduleType);
                return l_NewModelDefinitionDialog.DisplayDialog(p_Context);
            }
        }

        private bool DisplayDialog(RiskContext p_Context)
        {
            m_View.SetDialogState(m_Settings);

            if (Context.DisplayModalDialog(this) != DialogResult.OK)
            {
                return false;
            }

            // Only columns that are editable in the UI and visible count, taken as names in column
            // order. SequenceEqual below is order-sensitive, so a reordered list also counts as a
            // change.
            var oldColumns = m_Settings.TaskTableSettings.Columns.Where(x => x.IsEditableInUI && x.Visible).Select(x => x.Name());
            var oldGroupColumns = m_Settings.TaskTableSettings.Columns.Where(x => x.IsEditableInUI && x.Visible && x.GroupLevel > 0).Select(x => x.Name());
            var oldMaxRowGroupLevel = m_Settings.TaskTableSettings.MaxRowGroupLevel;
            var oldRowGroupingSetting = m_Settings.TaskTableSettings.EnableRowGrouping;

            m_View.GetDialogState(m_Settings);

            var visibleColumnSettingsHaveChanged = !oldColumns.SequenceEqual(m_Settings.TaskTableSettings.Columns.Where(x => x.IsEditableInUI && x.Visible).Select(x => x.Name()));
            var groupColumnSettingsHaveChanged = !oldGroupColumns.SequenceEqual(m_Settings.TaskTableSettings.Columns.Where(x => x.IsEditableInUI && x.Visible && x.GroupLevel > 0).Select(x => x.Name()));
            var maxRowGroupLevelHasChanged = !(oldMaxRowGroupLevel == m_Settings.TaskTableSettings.MaxRowGroupLevel);
            var rowGroupingSettingHasChanged = !(oldRowGroupingSetting == m_Settings.TaskTableSettings.EnableRowGrouping);

            // Telemetry
            if (visibleColumnSettingsHaveChanged)
            {
                p_Context.Telemetry.RecordEvent_SRA_Settings_VisibleColumnsChanged();        
            }

            if (groupColumnSettingsHaveChanged)
            {
                p_Context.Telemetry.RecordEvent_SRA_Settings_GroupColumnsChanged();              
            }

            // Turning row grouping on or off and changing the maximum group level share one event.
            if (rowGroupingSettingHasChanged || maxRowGroupLevelHasChanged)
            {
                p_Context.Telemetry.RecordEvent_SRA_Settings_GroupRowsChanged();              
            }

            // This event is recorded on every OK, even when nothing changed.
            p_Context.Telemetry.RecordEvent_SRA_Setting_Edit();

            return true;
        }

        private void m_View_SetAsDefaults(object sender, System.EventArgs e)
        {
            // Fills a fresh settings object from the dialog's current controls and saves it as the
            // defaults, leaving m_Settings unchanged.
            var settings = new SRASettings(m_Settings.m_SRAMain, true);
            m_View.GetDialogState(settings);
            settings.SaveAsDefaults();
        }

        private void m_View_ResetToDefaults(object sender, System.EventArgs e)
        {
            // Unlike the model definition dialog, reset here calls ReadDefaults before loading the
            // settings into the view.
            var settings = new SRASettings(m_Settings.m_SRAMain, false);
            settings.ReadDefaults();
            m_View.SetDialogState(settings);
        }

        private void m_View_ActiveTabChanged(SRASettingsDialogTab p_ActiveTab)
        {
            // Keeps the configuration's ActiveTab in step with the tab the user selects.
            m_View.DialogConfiguration.ActiveTab = p_ActiveTab;
        }
    }
}
