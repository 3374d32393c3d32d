/*
 * Runs a schedule audit on an SRA schedule and shows the issues found in a modal dialog, which can
 * export them to a report. Display computes the audit results from the schedule's audit settings
 * and the supplied delegates before the dialog opens. Afterwards it records telemetry that depends
 * on whether the audit ran during a new-model import or after an import.
 */
using Galvator.DT.XLUtil;
using Galvator.Risk.Main;
using Galvator.Risk.SRA.Forms;
using Galvator.Risk.Schedule;
using Galvator.DT.Reporting;
using Galvator.DT.Core;
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using ASP = Galvator.Risk.Main.AddinSessionProperties;
using Galvator.DT.CoreUI;

namespace Galvator.Risk.SRA
{
    internal partial class SRAScheduleAuditDialogController : AddinModalDialogController
    {
        private readonly ISRAScheduleAuditDialog m_View;

        internal static bool Display(RiskContext p_Context, SRASchedule p_SRASchedule, bool p_IsNewModel, EvaluateAuditSettingsDelegate p_EvaluateAuditSettingsDelegate, RetrieveLagThresholdDelegate p_RetrieveLagThresholdDelegate, TimeUnitLocalizationDelegate p_TimeUnitLocalizationDelegate, PredecessorLocalizationDelegate p_PredecessorLocalizationDelegate)
        {
            using (SRAScheduleAuditDialog l_View = new SRAScheduleAuditDialog(p_Context, p_IsNewModel))
            {
                SRAScheduleAuditDialogController l_Controller = new SRAScheduleAuditDialogController(p_Context, l_View);
                var dataSource = p_SRASchedule.Schedule.GetScheduleAuditResults(p_SRASchedule.Settings.ScheduleAuditSettings, p_EvaluateAuditSettingsDelegate, p_RetrieveLagThresholdDelegate, p_TimeUnitLocalizationDelegate, p_PredecessorLocalizationDelegate);

                var result = l_Controller.DisplayDialog(dataSource, p_IsNewModel);

                // Telemetry is recorded after the dialog closes, whether the user pressed OK or
                // not. The after-import branch also records the schedule's task count and audit
                // issue count.
                if (p_IsNewModel)
                {
                    p_Context.Telemetry.RecordEvent_SRA_Schedule_Audit_Run_During_Import();
                }
                else
                {
                    p_Context.Telemetry.RecordEvent_SRA_Schedule_Audit_Run_After_Import();
                    p_Context.Telemetry.RecordEvent_SRA_Schedule_Audit_tasks_have_Issues(p_SRASchedule.ScheduleStatistics.TaskCount, p_SRASchedule.ScheduleStatistics.ScheduleAuditIssueCount);
                }

                return result;
            }
        }

        private bool DisplayDialog(List<ScheduleAuditNode> p_DataSource, bool p_IsNewModel)
        {
            XLApplication.ClearStatusBar(Context.ExcelApplication);

            // Only during a new-model import does a null or empty result skip the dialog and
            // return true, as if OK were pressed. An audit run after import shows the dialog even
            // when there are no issues.
            if (p_IsNewModel)
            {
                if (p_DataSource == null || p_DataSource.Count == 0)
                {
                    // when running the Audit during an Import process there are no issues detected then 
                    // we need to mimic the user clicking on OK (ie do nothing) and closing the dialog
                    return true;
                }
            }

            m_View.SetDialogState(p_DataSource);

            // Returns true only when the user pressed OK.
            if (Context.DisplayModalDialog(this) != DialogResult.OK)
            {
                return false;
            }

            return true;
        }

        public void View_GenerateReportRequested(ReportDestinationType p_ReportType)
        {
            Report l_Report;

            l_Report = new Report(new DXReportObject());

            l_Report.DevExReport.ReportOutput = p_ReportType;
            l_Report.DevExReport.ReportName = Form.Text;

            // Unlike the import changes preview, the Excel query here offers the technicals
            // option, which starts switched on. Cancelling the query returns without building a
            // report.
            if (l_Report.DevExReport.ReportOutput == ReportDestinationType.Excel)
            {
                ReportColorScheme l_colourScheme = l_Report.DevExReport.ColorScheme;
                ReportExcelWorkbookType l_workbook = l_Report.DevExReport.ReportWhichExcelWorkbook;
                bool l_Techincals = true;
                if (Galvator.DT.Reporting.ExcelReportDestinationQueryDialog.QueryUser(Context, Form, ref l_colourScheme, ref l_workbook, ref l_Techincals))
                {
                    l_Report.DevExReport.ColorScheme = l_colourScheme;
                    l_Report.DevExReport.ReportWhichExcelWorkbook = l_workbook;
                }
                else
                {
                    return;
                } // user cancelled
            }

            // Generation runs inside CloseTemporarily, and any exception is shown through
            // DisplayAppException instead of reaching the caller.
            CloseTemporarily(() =>
            {
                try
                {
                    m_View.GenerateReport(l_Report);
                }
                catch (Exception p_Ex)
                {
                    Context.DisplayAppException(p_Ex, null);
                }
            });
        }
    }
}
