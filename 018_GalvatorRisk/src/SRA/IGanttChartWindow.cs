using System;
using System.Collections.Generic;
using System.Data;
using DevExpress.XtraGantt;
using Galvator.Risk.Schedule;
using Galvator.DT.Core;
using Galvator.DT.CoreUI;

namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Specifies the types of GanttChartWindow dimensions for serialisation/deserialisation purposes.
    /// </summary>
    public enum GanttChartDimensionType
    {
        /// <summary>
        /// These members are keys in IGanttChartWindow.SavedDimensions, so renaming one changes
        /// what a saved layout refers to.
        /// </summary>
        SplitterPosition,
        StatsPanelState,
        StatsPanelWidth,
        GanttColumnName,
        GanttColumnStartDate,
        GanttColumnFinishDate,
        GanttColumnDisplayDuration,
        GanttColumnCriticalYN,
        GanttColumnCriticalIndex,
        GanttColumnPredecessorDisplay,
    }

    /// <summary>
    /// View contract for the Gantt chart window; the window raises the events and the caller
    /// supplies data through SetDataSource and UpdateWindow.
    /// </summary>
    internal interface IGanttChartWindow
    {
        #region events
        /// <summary>
        /// The int argument is a task ID.
        /// </summary>
        event EventHandler<int> FocusedTaskChanged;
        event EventHandler<GanttChartMode> ChangeChartMode;
        /// <summary>
        /// The int argument is the new simulation index.
        /// </summary>
        event EventHandler<int> ChangeSimulationIndex;
        event EventHandler<GetTaskStatisticsEventArgs> GetTaskStatistics;
        event EventHandler DisplayGanttChartOptions;
        event EventHandler<GanttChartExportEventArgs> DisplayExportGanttChart;
        #endregion
        #region properties
        bool ProbabilisticModeEnabled { get; set; }
        bool SimulationSelectionEnabled { get; set; }
        /// <summary>
        /// Write-only; the window only shows this text and never returns it.
        /// </summary>
        string WarningMessage { set; }
        GanttTimescaleUnit TimescaleUnit { get; set; }
        /// <summary>
        /// Holds saved window dimensions, keyed by dimension type, for restoring the layout.
        /// </summary>
        Dictionary<GanttChartDimensionType, int> SavedDimensions { get; set; }

        #endregion

        #region methods
        /// <summary>
        /// Change the highlight task
        /// </summary>
        /// <param name="p_TaskId">The unique ID of the task (ID from the task column) </param>
        void SetFocusedTask(int p_TaskId);

        /// <summary>
        /// the process workspace data to the chart tasks - available when the GanttChartWindow needs to be redrawn at a new Simulation Index
        /// </summary>
        /// <param name="tasks"></param>
        /// <param name="p_DependencySource"></param>
        /// <param name="p_ChartState"></param>
        /// <param name="p_PreserveScrolling"></param>
        /// <param name="p_SimIndex"></param>
        /// <param name="p_InvalidIteration"></param>
        /// <param name="p_InvalidSimulation"></param>
        /// <param name="p_CalculateCriticalPath"></param>
        void SetDataSource(List<IGanttTask> tasks, DataTable p_DependencySource, GanttChartState p_ChartState, bool p_PreserveScrolling, int p_SimIndex, bool p_InvalidIteration, bool p_InvalidSimulation, bool p_CalculateCriticalPath);

        /// <summary>
        /// Update the Window after a change in the workspace - can be available when the ChartOptions and State have been changed
        /// </summary>
        /// <param name="projectName"></param>
        /// <param name="p_CriticalPathCalculationEnabled"></param>
        void UpdateWindow(string projectName, bool p_CriticalPathCalculationEnabled);
        #endregion
    }
}
