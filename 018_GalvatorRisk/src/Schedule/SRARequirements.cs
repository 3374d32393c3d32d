/*
 * Carries the options for one schedule import and the worksheets it fills, plus the event data
 * naming an imported file.
 */
using System;
using System.Windows.Forms;

using Excel = Microsoft.Office.Interop.Excel;
using Microsoft.Office.Interop.Excel;

using Galvator.Risk.Main;
using Galvator.DT.XLUtil;
using Galvator.Risk.SRA.Schedule;
using Galvator.Risk.Simulation;
using Galvator.DT.Simulation;
using DevExpress.XtraEditors;


namespace Galvator.Risk.Schedule
{
    internal class SRASettings
    {
        internal String FileLocation { get; set; }
        internal String WorkbookName { get; set; }
        internal Worksheet TaskOriginalDataWS { get; set; }
        internal Worksheet TaskScheduleWS { get; set; }
        internal Worksheet TaskModelWS { get; set; }
        internal SchedulePlacement Placement { get; set; }
        internal bool BypassScheduleRecalc { get; set; }
        internal bool TrackCriticalData { get; set; }
        /// <summary>
        /// When on, non-summary tasks in model input fields get a RiskPert formula instead of their
        /// raw duration. DefaultOutputs does the same for summary tasks, using RiskOutput.
        /// </summary>
        internal bool DefaultInputs { get; set; }
        internal bool DefaultOutputs { get; set; }

        public SRASettings()
        {
        }
    }

    class ImportEventArgs : EventArgs
    {
        public String FileName { get; }

        public ImportEventArgs(string p_FileName)
        {
            FileName = p_FileName;
        }
    }
}
