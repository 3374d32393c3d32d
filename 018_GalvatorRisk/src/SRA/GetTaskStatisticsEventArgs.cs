/*
 * Event data keyed by one task ID, fixed at construction. The Gantt state and options, the
 * statistics and the three flags are settable and hold their type defaults until assigned.
 */
using Galvator.DT.Simulation;
using Galvator.Risk.Schedule;
using System;
namespace Galvator.Risk.SRA;

    internal class GetTaskStatisticsEventArgs : EventArgs
    {
        #region Public Properties

        public int TaskId { get; }
        public GanttChartState GanttChartState { get; set; }
        public GanttOptions GanttChartOptions { get; set; }
        public TaskStatistics Statistics { get; set; }
        public bool InvalidSimulationData { get; set; }
        public bool InvalidIterationData { get; set; }
        public bool IsSummary { get; set; }

        public GetTaskStatisticsEventArgs(int p_TaskId)
        {
            TaskId = p_TaskId;
        }

        #endregion
    }
