/*
 * Shows a preview of the changes a schedule reimport makes and can export that preview as a
 * report. The controller holds the schedule before and after the reimport. The view asks for cell
 * values through View_GetOldColumnValue and View_GetNewColumnValue, which read each value from the
 * matching schedule by project field or by task UniqueID. Before report generation, the view steps
 * through every display mode and back. The report object is then handed to the view while the
 * dialog is closed temporarily.
 */
using Galvator.DT.XLUtil;
using Galvator.Risk.Main;
using Galvator.Risk.SRA.Forms;
using Galvator.Risk.Schedule;
using Galvator.DT.Reporting;
using Galvator.DT.Core;
using Galvator.DT.CoreUI;
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using ASP = Galvator.Risk.Main.AddinSessionProperties;
using Galvator.DT.Native;

namespace Galvator.Risk.SRA
{
    internal partial class SRAImportChangesPreviewDialogController : AddinModalDialogController
    {
        private readonly ISRAImportChangesPreviewDialog m_View;
        private readonly SRASchedule m_OldSRASchedule;
        private readonly SRASchedule m_NewSRASchedule;

        internal static bool Display(RiskContext p_Context, SRASchedule p_OldSRASchedule, SRASchedule p_NewSRASchedule, IEnumerable<ReimportChangeLog> p_ChangeLog)
        {
            using (SRAImportChangesPreviewDialog l_View = new SRAImportChangesPreviewDialog(p_Context))
            {
                SRAImportChangesPreviewDialogController l_Controller = new SRAImportChangesPreviewDialogController(p_Context, l_View, p_OldSRASchedule, p_NewSRASchedule, p_ChangeLog);
                return l_Controller.DisplayDialog(p_ChangeLog);
            }
        }

        /// <summary>
        /// Clears the Excel status bar before the modal dialog opens, and returns true only for OK.
        /// </summary>
        private bool DisplayDialog(IEnumerable<ReimportChangeLog> p_ChangeLog)
        {
            XLApplication.ClearStatusBar(Context.ExcelApplication);

            m_View.SetDialogState(p_ChangeLog);

            if (Context.DisplayModalDialog(this) != DialogResult.OK)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// For an Excel destination the user first picks the colour scheme and target workbook,
        /// with the technicals option turned off. Cancelling that query returns without building
        /// any report.
        /// </summary>
        public void View_GenerateReportRequested(ReportDestinationType p_ReportType)
        {
            Report l_Report;

            l_Report = new Report(new DXReportObject());

            l_Report.DevExReport.ReportOutput = p_ReportType;
            l_Report.DevExReport.ReportName = Form.Text;

            if (l_Report.DevExReport.ReportOutput == ReportDestinationType.Excel)
            {
                ReportColorScheme l_colourScheme = l_Report.DevExReport.ColorScheme;
                ReportExcelWorkbookType l_workbook = l_Report.DevExReport.ReportWhichExcelWorkbook;
                bool l_Techincals = false; // do not show Excel technicals option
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

            // Any exception raised while switching modes or generating the report is shown to the
            // user through DisplayAppException instead of reaching the caller.
            CloseTemporarily(() =>
            {
                try
                {
                    // Switch out Modes to generate all reports (this is because when report generated it just grabs what is visible)
                    var currentDisplayMode = m_View.DialogConfiguration.DisplayMode;
                    // Example: with modes A, B and C and the user on B, the loop switches to A and
                    // then to C, and the call below returns to B. Each of these switches is a real
                    // change that refreshes the view.
                    foreach (SRAImportChangesPreviewDialogDisplayMode displayMode in Enum.GetValues(typeof(SRAImportChangesPreviewDialogDisplayMode)))
                    {
                        if (displayMode == currentDisplayMode) { continue; } // only change if different

                        View_DisplayModeChanged(displayMode);
                    }

                    // Switch back to what the user had it on
                    View_DisplayModeChanged(currentDisplayMode);

                    // now generate the report
                    m_View.GenerateReport(l_Report);

                }
                catch (Exception p_Ex)
                {
                    Context.DisplayAppException(p_Ex, null);
                }
            });
        }

        public void View_DisplayModeChanged(SRAImportChangesPreviewDialogDisplayMode p_DisplayMode)
        {
            // Setting the mode the view already has does nothing, so UpdateDialogState runs only
            // on a real change.
            if (m_View.DialogConfiguration.DisplayMode == p_DisplayMode)
            {
                return;
            }

            m_View.DialogConfiguration.DisplayMode = p_DisplayMode;

            m_View.UpdateDialogState();
        }

        public void View_GetOldColumnValue(GetTaskFieldValueEventArgs p_Args)
        {
            // Project rows read a project-level field, and all other rows look up the task by
            // UniqueID. The formatted helpers take the SRA schedule, while the raw ones take its
            // inner Schedule.
            if (p_Args.Source == ReimportSource.Project)
            {
                p_Args.Value = p_Args.Formatted ? Utility.GetSRAProjectFieldValueFormatted(m_OldSRASchedule, p_Args.ColumnName) : Utility.GetSRAProjectFieldValue(m_OldSRASchedule.Schedule, p_Args.ColumnName);
            }
            else
            {
                var task = m_OldSRASchedule.Schedule.Tasks.ItemByUniqueID(p_Args.UniqueID);
                p_Args.Value = p_Args.Formatted ? Utility.GetSRATaskFieldValueFormatted(m_OldSRASchedule, task, p_Args.ColumnName) : Utility.GetSRATaskFieldValue(m_OldSRASchedule.Schedule, task, p_Args.ColumnName);
            }
        }

        public void View_GetNewColumnValue(GetTaskFieldValueEventArgs p_Args)
        {
            if (p_Args.Source == ReimportSource.Project)
            {
                p_Args.Value = p_Args.Formatted ? Utility.GetSRAProjectFieldValueFormatted(m_NewSRASchedule, p_Args.ColumnName) : Utility.GetSRAProjectFieldValue(m_NewSRASchedule.Schedule, p_Args.ColumnName);
            }
            else
            {
                // When the UniqueID has no task in the new schedule, the schedule argument falls
                // back to the old schedule while the task passed stays null. The old-value handler
                // above has no such fallback.
                var task = m_NewSRASchedule.Schedule.Tasks.ItemByUniqueID(p_Args.UniqueID);
                p_Args.Value = p_Args.Formatted ? Utility.GetSRATaskFieldValueFormatted(task != null ? m_NewSRASchedule : m_OldSRASchedule, task, p_Args.ColumnName) : Utility.GetSRATaskFieldValue((task != null ? m_NewSRASchedule.Schedule : m_OldSRASchedule.Schedule), task, p_Args.ColumnName);
            }
        }
    }
}
