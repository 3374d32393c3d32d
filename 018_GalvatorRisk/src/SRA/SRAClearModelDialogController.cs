/*
 * Shows the clear-model dialog for a set of task template settings and sends the user's choices to
 * telemetry. Display creates the view, wraps it in a controller and disposes the view when it is
 * done. DisplayDialog reloads p_Settings from the workbook and loads it into the view before
 * running the modal dialog. Only on OK does it copy the view's state back into p_Settings, and
 * WriteTelemetry reads it after that.
 */
using Galvator.DT.XLUtil;
using Galvator.Risk.Main;
using Galvator.Risk.SRA.Forms;
using Galvator.Risk.Schedule;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Galvator.Risk.SRA
{
    internal partial class SRAClearModelDialogController : AddinModalDialogController
    {
        private readonly ISRAClearModelDialog m_View;
        private IEnumerable<ColumnNames> m_VisibleColumns;

        /// <summary>
        /// Returns true only when the user pressed OK, and p_Settings then holds the dialog's
        /// choices. After a cancel, p_Settings holds what ReadFromWorkbook loaded.
        /// </summary>
        internal static bool Display(RiskContext p_Context, TaskTemplateSettings p_Settings, TaskTableSettings p_TableSettings)
        {
            using (SRAClearModelDialog l_View = new SRAClearModelDialog(p_Context))
            {
                SRAClearModelDialogController l_Controller = new SRAClearModelDialogController(p_Context, l_View, p_TableSettings);
                return l_Controller.DisplayDialog(p_Settings);
            }
        }

        private bool DisplayDialog(TaskTemplateSettings p_Settings)
        {
            p_Settings.ReadFromWorkbook();
            m_View.SetDialogState(p_Settings, m_VisibleColumns);

            if (Context.DisplayModalDialog(this) != DialogResult.OK)
            {
                return false;
            }

            m_View.GetDialogState(p_Settings);

            WriteTelemetry(p_Settings, (RiskContext)Context);

            return true;
        }

        private void WriteTelemetry(TaskTemplateSettings p_Settings, RiskContext p_Context)
        {
            // Both distribution events need DistributionTypeChanged, and SkipManualDistributions
            // picks which one is recorded, so at most one of the two fires.
            if (p_Settings.DistributionTypeChanged && p_Settings.SkipManualDistributions)
            {
                p_Context.Telemetry.RecordEvent_SRA_Clear_Model_Clear_Input_Distribution();
            }

            if (p_Settings.DistributionTypeChanged && !p_Settings.SkipManualDistributions)
            {
                p_Context.Telemetry.RecordEvent_SRA_Clear_Model_Clear_Manual_Distribution();
            }

            // Each output group is recorded whenever it is switched on, not only when it changed,
            // together with the keys of its selected columns.
            if (p_Settings.OutputSummaryTasks)
            {
                p_Context.Telemetry.RecordEvent_SRA_Clear_Model_Clear_Output_Summary_Task(Utility.GetSelectKeys(p_Settings.OutputSummaryTaskColumns));
            }

            if (p_Settings.OutputSubTasks)
            {
                p_Context.Telemetry.RecordEvent_SRA_Clear_Model_Clear_Output_Tasks(Utility.GetSelectKeys(p_Settings.OutputSubTaskColumns));
            }

            if (p_Settings.OutputMilestoneTasks)
            {
                p_Context.Telemetry.RecordEvent_SRA_Clear_Model_Clear_Output_Milestones_Task(Utility.GetSelectKeys(p_Settings.OutputMilestoneTaskColumns));
            }
        }
    }
}
