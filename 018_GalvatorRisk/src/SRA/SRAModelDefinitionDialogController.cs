/*
 * Shows the model definition dialog, which creates a new risk model, modifies an existing one or
 * adds new tasks, and records telemetry about the choices. The display mode given to Display is
 * fixed in the view's configuration and steers DisplayDialog. Only ModifyModel reloads the
 * settings from the workbook before showing the dialog and saves them back after OK. The two
 * handlers at the end work on fresh TaskTemplateSettings objects built from the same m_SRAMain,
 * not on the settings passed in.
 */
using Galvator.DT.XLUtil;
using Galvator.Risk.Main;
using Galvator.Risk.SRA.Forms;
using Galvator.Risk.Schedule;
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using ASP = Galvator.Risk.Main.AddinSessionProperties;

namespace Galvator.Risk.SRA
{
    internal partial class SRAModelDefinitionDialogController : AddinModalDialogController
    {
        private readonly ISRAModelDefinitionDialog m_View;
        private TaskTemplateSettings m_Settings;
        private IEnumerable<ColumnNames> m_VisibleColumns;

        /// <summary>
        /// Returns true only when the user pressed OK, and p_Settings then holds the dialog's
        /// values.
        /// </summary>
        internal static bool Display(RiskContext p_Context, SRAModelDefinitionDialogDisplayMode p_DisplayMode, TaskTemplateSettings p_Settings, TaskTableSettings p_TableSettings)
        {
            using (SRAModelDefinitionDialog l_View = new SRAModelDefinitionDialog(p_Context, p_DisplayMode))
            {
                SRAModelDefinitionDialogController l_Controller = new SRAModelDefinitionDialogController(p_Context, l_View, p_Settings, p_TableSettings);
                return l_Controller.DisplayDialog(p_Settings);
            }
        }

        private bool DisplayDialog(TaskTemplateSettings p_Settings)
        {
            // NewModel and NewTasks show p_Settings as the caller passed it; only ModifyModel
            // loads the current workbook values first.
            if (m_View.DialogConfiguration.DisplayMode == SRAModelDefinitionDialogDisplayMode.ModifyModel)
            {
                p_Settings.ReadFromWorkbook();
            }

            m_View.SetDialogState(p_Settings, m_VisibleColumns);

            if (Context.DisplayModalDialog(this) != DialogResult.OK)
            {
                return false;
            }

            // Copies the dialog's values into p_Settings. The telemetry below reads these values,
            // so this step must come first.
            m_View.GetDialogState(p_Settings);

            switch (m_View.DialogConfiguration.DisplayMode)
            {
                case SRAModelDefinitionDialogDisplayMode.NewModel:
                {
                    NewModelWriteTelemetry(p_Settings, (RiskContext)Context);
                    break;
                }
                case SRAModelDefinitionDialogDisplayMode.ModifyModel:
                {
                    // Telemetry is recorded before SaveToWorkbook. NewTasks records nothing and
                    // saves nothing here.
                    ModifyWriteTelemetry(p_Settings, (RiskContext)Context);
                    p_Settings.SaveToWorkbook();
                    break;
                }
                case SRAModelDefinitionDialogDisplayMode.NewTasks:
                {
                    break;
                }
            }

            return true;
        }

        private void NewModelWriteTelemetry(TaskTemplateSettings p_Settings, RiskContext p_Context)
        {
            // Template types not listed here record no template event.
            switch (p_Settings.TemplateType)
            {
                case TaskTemplateType.PercOfOriginalDuration:
                    p_Context.Telemetry.RecordEvent_SRA_Import_Percent_Original_Duration();
                    break;
                case TaskTemplateType.PercChangeFromOriginalDuration:
                    p_Context.Telemetry.RecordEvent_SRA_Import_Percent_Change_Original_Duration();
                    break;
                case TaskTemplateType.ExplicitTimeEstimation:
                    p_Context.Telemetry.RecordEvent_SRA_Import_Explicit_Time_Estimation();
                    break;
                case TaskTemplateType.PlusMinusExplicitTimeEstimation:
                    p_Context.Telemetry.RecordEvent_SRA_Import_Change_Explicit_Time_Estimation();
                    break;
            }

            // Default is None, so no distribution and no outputs
            if (p_Settings.DistributionType == TaskTemplateDistributionType.None &&
                !p_Settings.OutputMilestoneTasks &&
                !p_Settings.OutputSubTasks &&
                !p_Settings.OutputSummaryTasks)
            {
                p_Context.Telemetry.RecordEvent_SRA_Import_None_Default();
            }
            else
            {
                // Any other combination records the distribution type's name. For example, a None
                // distribution with only subtask outputs enabled still records an input
                // distribution event with the text None.
                p_Context.Telemetry.RecordEvent_SRA_Import_AddInputDistribution(p_Settings.DistributionType.ToString());
            }

            // An output event is recorded for each enabled output group, each with the keys of its
            // selected columns.
            if (p_Settings.OutputSummaryTasks)
            {
                p_Context.Telemetry.RecordEvent_SRA_Import_Add_Output_Summary_Task(Utility.GetSelectKeys(p_Settings.OutputSummaryTaskColumns));
            }

            if (p_Settings.OutputSubTasks)
            {
                p_Context.Telemetry.RecordEvent_SRA_Import_Add_Output_Tasks(Utility.GetSelectKeys(p_Settings.OutputSubTaskColumns));
            }

            if (p_Settings.OutputMilestoneTasks)
            {
                p_Context.Telemetry.RecordEvent_SRA_Import_Add_Output_Milestones_Task(Utility.GetSelectKeys(p_Settings.OutputMilestoneTaskColumns));
            }
        }

        private void ModifyWriteTelemetry(TaskTemplateSettings p_Settings, RiskContext p_Context)
        {
            // Each changed value records its own event, independent of the others. The output
            // events at the end fire whenever the group is enabled, not only when it changed.
            if (p_Settings.DistributionTypeChanged)
            {
                p_Context.Telemetry.RecordEvent_SRA_Modify_Model_Modify_Distributions(p_Settings.DistributionType.ToString());
            }

            if (p_Settings.OptimisticValueChanged)
            {
                p_Context.Telemetry.RecordEvent_SRA_Modify_Model_Modify_Optimistic();
            }

            if (p_Settings.MostLikelyValueChanged)
            {
                p_Context.Telemetry.RecordEvent_SRA_Modify_Model_Modify_Most_Likely();
            }

            if (p_Settings.PessimisticValueChanged)
            {
                p_Context.Telemetry.RecordEvent_SRA_Modify_Model_Modify_Pessimistic();
            }

            if (p_Settings.TopPercentileChanged)
            {
                p_Context.Telemetry.RecordEvent_SRA_Modify_Model_Modify_Upper_Percentile();
            }

            if (p_Settings.BottomPercentileChanged)
            {
                p_Context.Telemetry.RecordEvent_SRA_Modify_Model_Modify_Lower_Percentile();
            }

            if (p_Settings.StandardDeviationChanged)
            {
                p_Context.Telemetry.RecordEvent_SRA_Modify_Model_Modify_Standard_Deviation();
            }

            // A change to either alpha value, or to both, records one shared event.
            if (p_Settings.Alpha1Changed || p_Settings.Alpha2Changed)
            {
                p_Context.Telemetry.RecordEvent_SRA_Modify_Model_Modify_Alpha_Options();
            }

            if (p_Settings.OutputSummaryTasks)
            {
                p_Context.Telemetry.RecordEvent_SRA_Modify_Model_Modify_Output_Summary_Task(Utility.GetSelectKeys(p_Settings.OutputSummaryTaskColumns));
            }

            if (p_Settings.OutputSubTasks)
            {
                p_Context.Telemetry.RecordEvent_SRA_Modify_Model_Modify_Output_Tasks(Utility.GetSelectKeys(p_Settings.OutputSubTaskColumns));
            }

            if (p_Settings.OutputMilestoneTasks)
            {
                p_Context.Telemetry.RecordEvent_SRA_Modify_Model_Modify_Output_Milestones_Task(Utility.GetSelectKeys(p_Settings.OutputMilestoneTaskColumns));
            }
        }

        /// <summary>
        /// Fills a fresh settings object from the dialog's current controls and saves it as the
        /// defaults. m_Settings and the caller's settings stay unchanged.
        /// </summary>
        private void m_View_SetAsDefaults(object sender, EventArgs e)
        {
            TaskTemplateSettings settings = new TaskTemplateSettings(m_Settings.m_SRAMain, true);
            m_View.GetDialogState(settings);
            settings.SaveAsDefaults();
        }

        /// <summary>
        /// Loads a fresh settings object into the view, built with false where the handler above
        /// passes true. The edited settings change only if the user then presses OK.
        /// </summary>
        private void m_View_ResetToDefaults(object sender, EventArgs e)
        {
            TaskTemplateSettings settings = new TaskTemplateSettings(m_Settings.m_SRAMain, false);
            m_View.SetDialogState(settings, m_VisibleColumns);
        }
    }
}
