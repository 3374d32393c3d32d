/*
 * Declares the view contract for previewing re-import changes. A caller passes ReimportChangeLog
 * records through SetDialogState, then listens for display-mode changes, report requests for a
 * chosen destination, and old and new task field-value requests. A built Report comes back to the
 * dialog through GenerateReport.
 */
using System;
using System.Collections.Generic;
using Galvator.DT.Reporting;
using Galvator.Risk.Schedule;

namespace Galvator.Risk.SRA
{
    internal interface ISRAImportChangesPreviewDialog
    {
        #region events

        event Action<SRAImportChangesPreviewDialogDisplayMode> DisplayModeChanged;
        event Action<ReportDestinationType> GenerateReportRequested;
        /// <summary>
        /// These events use Action, which returns nothing, so a handler can only pass a looked-up
        /// value back through the argument object.
        /// </summary>
        event Action<GetTaskFieldValueEventArgs> GetOldTaskFieldValue;
        event Action<GetTaskFieldValueEventArgs> GetNewTaskFieldValue;

        #endregion

        #region properties

        SRAImportChangesDialogConfiguration DialogConfiguration { get; }

        #endregion

        #region methods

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
        /// The import change log
        /// </summary>
        /// <param name="p_ReimportChangeLog"></param>
        void SetDialogState(IEnumerable<ReimportChangeLog> p_ReimportChangeLog);

        #endregion
    }
}
