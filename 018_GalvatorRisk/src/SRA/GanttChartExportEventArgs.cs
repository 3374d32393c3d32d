/*
 * Event data pairing a report destination with a Gantt user control; both properties are settable
 * and unset until assigned.
 */
using Galvator.DT.Reporting;
using Galvator.Risk.SRA.Controls;
using System;
namespace Galvator.Risk.SRA;

    internal class GanttChartExportEventArgs : EventArgs
    {
        #region Public Properties

        public ReportDestinationType Destination { get; set; }

        public SRAGanttUserControl SRAGanttControl { get; set; }

        #endregion
    }
