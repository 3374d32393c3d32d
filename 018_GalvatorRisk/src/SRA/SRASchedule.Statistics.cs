/*
 * Reads each schedule task's baseline and simulated figures, and gathers Monte Carlo results from
 * the statistics worksheet, where task index k sits on row k + 2. GetTaskStatistics fills one
 * TaskStatistics record for one task. It copies the plan values from Schedule.Tasks and cell
 * addresses on the task template sheet, and, when a simulation index is given, adds distribution
 * figures for start, finish, duration and criticality. GetProbabilisticData walks every task row
 * and packs raw doubles into one flat array. Both find a cell's results the same way: the first
 * CellRefFunc on the statistics cell gives a target index into NativeResults.CellRefFuncTargets,
 * and Sims selects the simulation. The remaining members rebuild column attributes, refresh Gantt
 * preferences, forward cleanup calls to Schedule and report progress while template data is
 * generated.
 */
using System;
using System.Linq;
using Microsoft.Office.Interop.Excel;
using MS_Excel = Microsoft.Office.Interop.Excel;
using Galvator.Risk.Schedule;
using Galvator.Risk.Main;
using Galvator.DT.XLUtil;
using Galvator.DT.Simulation;
using Galvator.DT.Simulation.Excel;
using Galvator.DT.Core;
using Galvator.DT.CoreUI;
using Galvator.DT.Native;
using Galvator.DT.Reporting;
using DevExpress.XtraGantt;
using DevExpress.XtraPrinting;
using DevExpress.XtraTreeList;
using DevExpress.XtraTreeList.Menu;
using DevExpress.XtraTreeList.Nodes;


namespace Galvator.Risk.SRA
{
    internal partial class SRASchedule
    {
        // Statistics - Get data
        public TaskStatistics GetTaskStatistics(int p_Index, out bool p_InvalidSimulationData, int? p_SimIndex = null)
        {
            // Task index 0 maps to statistics row 2, so p_Index 3 reads row 5. The task template
            // cells further down use nRow - 1, which is p_Index + 1, as the row inside each column
            // range.
            int nRow = p_Index + 2; // Task Statistics have two header rows
            // The local function below captures this flag and sets it. It is copied to the out
            // parameter only at the end, so it covers every date conversion in the call.
            bool bInvalidSimulationData = false;

            // Simulated dates arrive as OLE Automation doubles. NaN becomes DateTime.MinValue and
            // raises the invalid-data flag. Any other value goes through DateTime.FromOADate,
            // which throws ArgumentException for values outside the OA date range; that exception
            // is not caught here.
            DateTime DoubleToDateSafe(double p_Value)
            {
                if (double.IsNaN(p_Value))
                {
                    bInvalidSimulationData = true;
                    return DateTime.MinValue;
                }
                else
                {
                    return DateTime.FromOADate(p_Value);
                }
            }

            TaskStatistics ts = new TaskStatistics();


            // Each column letter comes from a defined name on the statistics sheet. It is later
            // joined with nRow into an address string, such as the column name followed by "5" for
            // p_Index 3, to look up the simulated cell.
            string startDateCol       = Utility.GetExcelColumnName(Settings.TaskStatisticsWS.DefinedNameGetRange("__SRA_StatisticsStartDate").Column);
            string finishDateCol      = Utility.GetExcelColumnName(Settings.TaskStatisticsWS.DefinedNameGetRange("__SRA_StatisticsFinishDate").Column);
            string durationCol        = Utility.GetExcelColumnName(Settings.TaskStatisticsWS.DefinedNameGetRange("__SRA_StatisticsDuration").Column);
            string criticalIndexCol   = Utility.GetExcelColumnName(Settings.TaskStatisticsWS.DefinedNameGetRange("__SRA_StatisticsCriticalPath").Column);

            // Task Data
            ts.Name = Schedule.Tasks[p_Index].Name;
            // Plan data comes straight from the schedule task and needs no simulation. Every field
            // from here down to the cell references is filled even when p_SimIndex is null.
            ts.PredecessorDisplay = Schedule.Tasks[p_Index].PredecessorDisplay;

            ts.IsMilestone = Schedule.Tasks[p_Index].IsMilestone;

            // IsCritical keeps the original plan's flag, while IsCriticalIteration below takes the
            // value calculated for the current iteration.
            ts.IsCritical = Schedule.Tasks[p_Index].IsCriticalOriginal;
            ts.PercentComplete = Schedule.Tasks[p_Index].PercentComplete;
            ts.IsActive = Schedule.Tasks[p_Index].IsActive;

            // The "Original" fields hold the baseline, and the "Iteration" fields hold the task's
            // current StartDate, FinishDate and Duration.
            ts.StartDateOriginal = Schedule.Tasks[p_Index].StartDateOriginal;
            ts.StartDateIteration = Schedule.Tasks[p_Index].StartDate;

            ts.FinishDateOriginal = Schedule.Tasks[p_Index].FinishDateOriginal;
            ts.FinishDateIteration = Schedule.Tasks[p_Index].FinishDate;

            ts.DurationOriginal = Schedule.Tasks[p_Index].DurationOriginal;
            ts.DurationUnit = Schedule.Tasks[p_Index].DurationUnit;
            ts.DurationIteration = Schedule.Tasks[p_Index].Duration;

            ts.IsCriticalIteration = Schedule.Tasks[p_Index].IsCriticalCalculated;
            // The cell references point into the task template sheet and are written without the
            // workbook qualifier, relative to that sheet's own workbook.
            MS_Excel.Worksheet taskWS = Settings.TaskTemplateWS.ws;
            MS_Excel.Workbook taskWs_Workbook = taskWS.ParentWorkbook();

            // Start
            MS_Excel.Range start = Utility.GetRangeByColumnName(taskWS, ColumnNames.START_DATE).Cell(nRow - 1, 1);
            ts.StartDateCellRef = start.GetWorkbookDequalifiedAddress(taskWs_Workbook, true, false);

            // End
            MS_Excel.Range end = Utility.GetRangeByColumnName(taskWS, ColumnNames.END_DATE).Cell(nRow - 1, 1);
            ts.FinishDateCellRef = end.GetWorkbookDequalifiedAddress(taskWs_Workbook, true, false);

            // Duration
            MS_Excel.Range duration = Utility.GetRangeByColumnName(taskWS, ColumnNames.CALC_DURATION_DAYS).Cell(nRow - 1, 1);
            ts.DurationCellRef = duration.GetWorkbookDequalifiedAddress(taskWs_Workbook, true, false);

            // Simulation Data
            if (p_SimIndex != null)
            {
                // First for date type results
                Galvator.DT.Simulation.Excel.Worksheet excelSimWS = Context.SimulationResults.NativeResults.Workbooks[Settings.WorkbookName].Worksheets[Settings.TaskStatisticsWS.Name];
                // This lookup runs only when a simulation index is supplied; without one, the
                // statistical fields keep their default values. It assumes the statistics cell
                // carries at least one CellRefFunc, since element 0 is read directly.
                int srFuncIndex = excelSimWS.CellByAddress[string.Format("{0}{1}", startDateCol, nRow)].CellRefFuncs[0].TargetIndex;

                // Set some values from Risk Engine
                Galvator.DT.Simulation.Excel.CellRefFuncTargetSimResults cellRefFuncTargetSimResults = Context.SimulationResults.NativeResults.CellRefFuncTargets[srFuncIndex].Sims[p_SimIndex.Value];

                // Convert to date types
                ts.StartDateMinimum = DoubleToDateSafe(cellRefFuncTargetSimResults.Statistics.Minimum);
                ts.StartDateMaximum = DoubleToDateSafe(cellRefFuncTargetSimResults.Statistics.Maximum);
                ts.StartDateMean = DoubleToDateSafe(cellRefFuncTargetSimResults.Statistics.Mean);
                // The median uses the WeightedAverageAtX_np percentile method at 0.5, while the
                // lower and upper tails below use the Excel method with the Gantt chart's
                // configured tail probabilities.
                ts.StartDateMedian = DoubleToDateSafe(cellRefFuncTargetSimResults.PtoX(PercentileMethod.WeightedAverageAtX_np, 0.5));
                // The standard deviation stays a plain double, a spread in days, because it is not
                // a date and is not passed through DoubleToDateSafe.
                ts.StartDateStdDev = cellRefFuncTargetSimResults.Statistics.StandardDeviation;
               
                ts.StartDateLowerP = DoubleToDateSafe(cellRefFuncTargetSimResults.PtoX(
                    PercentileMethod.Excel, Settings.GanttChartOptions.LowerPTail));

                ts.StartDateUpperP = DoubleToDateSafe(cellRefFuncTargetSimResults.PtoX(
                    PercentileMethod.Excel, Settings.GanttChartOptions.UpperPTail));
                // XtoP goes the other way from PtoX, turning a value into a probability. The
                // baseline start is converted to an OA date so it is on the same scale as the
                // simulated samples.
                ts.StartDateOriginalXtoP = cellRefFuncTargetSimResults.XtoP(Schedule.Tasks[p_Index].StartDateOriginal.ToOADate());

                // Next for finish date
                int finFuncIndex = excelSimWS.CellByAddress[string.Format("{0}{1}", finishDateCol, nRow)].CellRefFuncs[0].TargetIndex;
                // Set some values from Risk Engine
                Galvator.DT.Simulation.Excel.CellRefFuncTargetSimResults cellRefFuncTargetSimResultsFin = Context.SimulationResults.NativeResults.CellRefFuncTargets[finFuncIndex].Sims[p_SimIndex.Value];
                // Convert to date types
                ts.FinishDateMinimum = DoubleToDateSafe(cellRefFuncTargetSimResultsFin.Statistics.Minimum);
                // The finish date follows the same pattern as the start date, using the finish
                // column's own target and simulation results.
                ts.FinishDateMaximum = DoubleToDateSafe(cellRefFuncTargetSimResultsFin.Statistics.Maximum);
                ts.FinishDateMean = DoubleToDateSafe(cellRefFuncTargetSimResultsFin.Statistics.Mean);
                ts.FinishDateMedian = DoubleToDateSafe(cellRefFuncTargetSimResultsFin.PtoX(PercentileMethod.WeightedAverageAtX_np, 0.5));
                ts.FinishDateStdDev = cellRefFuncTargetSimResultsFin.Statistics.StandardDeviation;

                ts.FinishDateLowerP = DoubleToDateSafe(cellRefFuncTargetSimResultsFin.PtoX(
                    PercentileMethod.Excel, Settings.GanttChartOptions.LowerPTail));

                ts.FinishDateUpperP = DoubleToDateSafe(cellRefFuncTargetSimResultsFin.PtoX(
                    PercentileMethod.Excel, Settings.GanttChartOptions.UpperPTail));
                ts.FinishDateOriginalXtoP = cellRefFuncTargetSimResultsFin.XtoP(Schedule.Tasks[p_Index].FinishDateOriginal.ToOADate());

                // Next for durations
                int duraFuncIndex = excelSimWS.CellByAddress[string.Format("{0}{1}", durationCol, nRow)].CellRefFuncs[0].TargetIndex;
                // Set some values from Risk Engine
                Galvator.DT.Simulation.Excel.CellRefFuncTargetSimResults cellRefFuncTargetSimResultsDura = Context.SimulationResults.NativeResults.CellRefFuncTargets[duraFuncIndex].Sims[p_SimIndex.Value];
                // Duration figures stay raw doubles. They do not go through DoubleToDateSafe, so a
                // NaN here is stored as-is and does not set the invalid-data flag.
                ts.DurationMinimum = cellRefFuncTargetSimResultsDura.Statistics.Minimum;
                ts.DurationMaximum = cellRefFuncTargetSimResultsDura.Statistics.Maximum;
                ts.DurationMean = cellRefFuncTargetSimResultsDura.Statistics.Mean;
                ts.DurationMedian = cellRefFuncTargetSimResultsDura.PtoX(PercentileMethod.WeightedAverageAtX_np, 0.5);
                ts.DurationStdDev = cellRefFuncTargetSimResultsDura.Statistics.StandardDeviation;
                ts.DurationLowerP = cellRefFuncTargetSimResultsDura.PtoX(
                    PercentileMethod.Excel, Settings.GanttChartOptions.LowerPTail);
                ts.DurationUpperP = cellRefFuncTargetSimResultsDura.PtoX(
                    PercentileMethod.Excel, Settings.GanttChartOptions.UpperPTail);
                // The baseline duration is passed to XtoP directly as a number, with no date
                // conversion.
                ts.DurationOriginalXtoP = cellRefFuncTargetSimResultsDura.XtoP(Schedule.Tasks[p_Index].DurationOriginal);

                // Next for Critical
                int criJFuncIndex = excelSimWS.CellByAddress[string.Format("{0}{1}", criticalIndexCol, nRow)].CellRefFuncs[0].TargetIndex;
                // Set some values from Risk Engine
                Galvator.DT.Simulation.Excel.CellRefFuncTargetSimResults cellRefFuncTargetSimResultsCriticalIndex = Context.SimulationResults.NativeResults.CellRefFuncTargets[criJFuncIndex].Sims[p_SimIndex.Value];

                // The critical index is the mean of the criticality cell's simulated values. For
                // example, if that cell yields 1 when the task is critical and 0 otherwise, 300
                // critical runs out of 1000 give 0.3.
                ts.CriticalIndex = cellRefFuncTargetSimResultsCriticalIndex.Statistics.Mean;
            }

            // The out parameter is assigned only after all conversions, so it is false when
            // p_SimIndex is null.
            p_InvalidSimulationData = bInvalidSimulationData;

            return ts;
        }

        private string LocalizeWorkContourType(object p_Context, WorkContourType p_WorkContourType)
        {
            // A null context is rejected before the enum is examined.
            if (p_Context == null)
            {
                throw new ArgumentNullException("p_Context");
            }

            // Each known contour maps to a fixed English label; any value not listed throws
            // ArgumentOutOfRangeException.
            switch (p_WorkContourType)
            {
               case WorkContourType.Contoured:
                    return "Contoured";
                case WorkContourType.Undefined:
                    return "Undefined";
                case WorkContourType.Flat:
                    return "Flat";
                case WorkContourType.BackLoaded:
                    return "Back Loaded";
                case WorkContourType.FrontLoaded:
                    return "Front Loaded";
                case WorkContourType.DoublePeak:
                    return "Double Peak";
                case WorkContourType.EarlyPeak:
                    return "Early Peak";
                case WorkContourType.LatePeak:
                    return "Late Peak";
                case WorkContourType.Bell:
                    return "Bell";
                case WorkContourType.Turtle:
                    return "Turtle";
                default:
                    throw new ArgumentOutOfRangeException("p_WorkContourType");
            }
        }

        // Get Simulation Results data - done quickly to return full data set
        private double[] GetProbabilisticData(int p_SimIndex, double p_LowerPTail, double p_UpperPTail, object p_LowerMiddlePointMarker, object p_UpperMiddlePointMarker)
        {
            // These use the same defined-name columns as GetTaskStatistics, but duration is not
            // needed for this packed array.
            string startDateCol       = Utility.GetExcelColumnName(Settings.TaskStatisticsWS.DefinedNameGetRange("__SRA_StatisticsStartDate").Column);
            string finishDateCol      = Utility.GetExcelColumnName(Settings.TaskStatisticsWS.DefinedNameGetRange("__SRA_StatisticsFinishDate").Column);
            string criticalIndexCol   = Utility.GetExcelColumnName(Settings.TaskStatisticsWS.DefinedNameGetRange("__SRA_StatisticsCriticalPath").Column);

            // Unlike GetTaskStatistics, the results workbook is found through the native index the
            // context holds for the named workbook, not by indexing with the workbook name.
            int workbookTsIndex = Context[Galvator.DT.XLUtil.
                XLWorkbook.FromName(Context.ExcelApplication, Settings.WorkbookName)].SimModelWorkbookNativeIndex;
            var excelSimWS = Context.SimulationResults.NativeResults
                .Workbooks[workbookTsIndex].Worksheets[Settings.TaskStatisticsWS.Name];

            // j is the write cursor into results and advances once per stored value, so the
            // packing is sequential and has no fixed stride.
            int j = 0;

            // Up to 7 values per task: min, lowP, (opt) lower middle, (opt) upper middle, highP, max, critical index
            double[] results = new double[Schedule.Tasks.Count * 7];

            // i is the statistics row, not the task index: task k is read from row k + 2, the same
            // mapping as GetTaskStatistics.
            for (int i = 2; i < Schedule.Tasks.Count + 2; i++)
            {
                // Start
                int srFuncIndex = excelSimWS.CellByAddress[string.Format("{0}{1}", startDateCol, i)].CellRefFuncs[0].TargetIndex;
                // Set some values from Risk Engine
                CellRefFuncTargetSimResults cellRefFuncTargetSimResultsStart = Context.SimulationResults.NativeResults.CellRefFuncTargets[srFuncIndex].Sims[p_SimIndex];

                // Results table
                results[j] = cellRefFuncTargetSimResultsStart.Statistics.Minimum; j++;
                // Values are stored as raw OA-date doubles with no NaN handling; callers must
                // convert them and check for NaN themselves.
                results[j] = cellRefFuncTargetSimResultsStart.PtoX(PercentileMethod.Excel, p_LowerPTail); j++;

                // Add middle marker item (used if only two tails drawn)
                switch ((Galvator.DT.Core.DistributionStatistic)p_LowerMiddlePointMarker)
                {
                    // Casting the boxed marker to DistributionStatistic throws if the marker is
                    // null. If it is neither Mean nor Median, no value is written and j does not
                    // move. With no markers each task takes 5 slots, so 10 tasks fill 50 of the 70
                    // allocated entries and the rest stay zero. Callers must know which markers
                    // were passed to read the layout.
                    case DistributionStatistic.Mean:                                                              // statistics mean
                        results[j] = cellRefFuncTargetSimResultsStart.Statistics.Mean; j++;
                        break;
                    case DistributionStatistic.Median:                                                            // statistics median
                        results[j] = cellRefFuncTargetSimResultsStart.PtoX(PercentileMethod.WeightedAverageAtX_np, 0.5); j++;
                        break;
                }

                // Finish
                int finFuncIndex = excelSimWS.CellByAddress[string.Format("{0}{1}", finishDateCol, i)].CellRefFuncs[0].TargetIndex;
                // Set some values from Risk Engine
                Galvator.DT.Simulation.Excel.CellRefFuncTargetSimResults cellRefFuncTargetSimResultsFin = Context.SimulationResults.NativeResults.CellRefFuncTargets[finFuncIndex].Sims[p_SimIndex];

                // Add middle marker item (used if only two tails drawn)
                switch ((Galvator.DT.Core.DistributionStatistic)p_UpperMiddlePointMarker)
                {
                    // The upper middle marker uses the finish-date distribution. The full per-task
                    // order is start minimum, start lower tail, optional start middle, optional
                    // finish middle, finish upper tail, finish maximum, then criticality.
                    case DistributionStatistic.Mean:                                                              // statistics mean
                        results[j] = cellRefFuncTargetSimResultsFin.Statistics.Mean; j++;
                        break;
                    case DistributionStatistic.Median:                                                            // statistics median
                        results[j] = cellRefFuncTargetSimResultsFin.PtoX(PercentileMethod.WeightedAverageAtX_np, 0.5); j++;
                        break;
                }
                
                results[j] = cellRefFuncTargetSimResultsFin.PtoX(PercentileMethod.Excel, p_UpperPTail); j++;
                results[j] = cellRefFuncTargetSimResultsFin.Statistics.Maximum; j++;


                // Criticality
                int criJFuncIndex = excelSimWS.CellByAddress[string.Format("{0}{1}", criticalIndexCol, i)].CellRefFuncs[0].TargetIndex;
                // Set some values from Risk Engine
                Galvator.DT.Simulation.Excel.CellRefFuncTargetSimResults cellRefFuncTargetSimResultsCriticalIndex = Context.SimulationResults.NativeResults.CellRefFuncTargets[criJFuncIndex].Sims[p_SimIndex];

                // Criticality is the mean of the criticality cell's samples, as in
                // GetTaskStatistics, and is always the last value for each task.
                results[j] = cellRefFuncTargetSimResultsCriticalIndex.Statistics.Mean; j++;
            }

            return results;
        }

        // Miscellaneous functionality
        private void SetupColumnAttributes()
        {
            // The column attribute list is rebuilt from scratch and sized by the current task
            // count, replacing the earlier list.
            this.Settings.ScheduleColumnList = new ColumnAttributeList()
                { g_Items = Utility.SetupColumnAttributes(this.Schedule.Tasks.Count) };
        }

        internal void UpdateGanttPreferences()
        {
            bool milestoneOrDisplayDiff;
            // UpdatePreferences reports through its out flag whether the change affects how
            // simulation data is drawn. Only then is the cached Gantt simulation data thrown away;
            // otherwise it is kept.
            Settings.GanttChartOptions.UpdatePreferences(out milestoneOrDisplayDiff);
            if (milestoneOrDisplayDiff)
            {
                CleanupGanttSimulationData();          // redo simulation data if have p-tails or no p-tails difference
            }
        }

        internal void CleanupGanttSimulationData()
        {
            // This only forwards to the schedule, which holds the Gantt simulation data.
            Schedule.CleanupGanttSimulationData();
        }

        internal void CleanupGanttIterationData()
        {
            // This only forwards to the schedule, which holds the per-iteration Gantt data.
            Schedule.CleanupGanttIterationData();
        }

        internal void GenerateWorksheetContent(string p_StepName, UpdateProgressCountDelegate p_MaxCountDelegate, UpdateProgressCountDelegate p_CurrentCountDelegate, UpdateProgressTextDelegate p_TextDelegate,
            GetProgressCancelledDelegate p_GetCanceledDelegate)
        {
            // Each progress delegate is optional and invoked with ?., so null callbacks are
            // skipped. Progress is set to step 1 of Tasks.Count before template generation starts.
            p_TextDelegate?.Invoke(p_StepName);

            p_MaxCountDelegate?.Invoke(Schedule.Tasks.Count);
            p_CurrentCountDelegate?.Invoke(1);

            // The same max, current and cancel delegates are passed on so CreateTemplateData can
            // keep reporting progress; the fourth argument is passed as null.
            CreateTemplateData(p_MaxCountDelegate, p_CurrentCountDelegate, p_GetCanceledDelegate, null);
        }
    }
}
