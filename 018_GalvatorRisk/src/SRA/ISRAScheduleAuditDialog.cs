using System;
using System.Collections.Generic;
using Galvator.DT.Reporting;
using Galvator.Risk.Schedule;
using Microsoft.Office.Interop.Excel;

namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Shows schedule audit results and asks its presenter to build a report for the chosen
    /// destination.
    /// </summary>
    internal interface ISRAScheduleAuditDialog
    {
        event Action<ReportDestinationType> GenerateReportRequested;

        SRAScheduleAuditDialogConfiguration DialogConfiguration { get; }

        /// <summary>
        /// Generate the report
        /// </summary>
        /// <param name="p_Report">The report</param>
        void GenerateReport(Report p_Report);

        /// <summary>
        /// Update dialog state
        /// </summary>
        void UpdateDialogState();

        /// <summary>
        /// The check log data source
        /// </summary>
        /// <param name="p_DataSource">This data source of the dialog</param>
        void SetDialogState(List<ScheduleAuditNode> p_DataSource);
    }
}
