using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraGantt;
using Microsoft.Office.Interop.Excel;
using Galvator.DT.Core;
using Galvator.DT.CoreUI;
using Galvator.DT.Reporting;
using Galvator.DT.Simulation;
using Galvator.DT.XLUtil;
using Galvator.Risk.Main;
using Galvator.Risk.Schedule;
using Galvator.Risk.SRA.Controls;
using Galvator.Risk.SRA.Forms;

namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Controller for the Gantt Chart window.
    /// </summary>
    /// <seealso cref="Galvator.DT.XLUtil.AddinModelessWindowController" />
    public partial class GanttChartWindowController : AddinModelessWindowController
    {
        #region Private Data Members

        /// <summary>
        /// The view for this controller.
        /// </summary>
        private readonly IGanttChartWindow m_View;
        /// <summary>
        /// Guards the two-way selection sync so that a selection change triggered by one side does
        /// not echo back from the other.
        /// </summary>
        private readonly SRAMain m_SRAMainObject;
        private bool m_PreventSynchronizationEvents;
        /// <summary>
        /// Set when probabilistic mode was dropped only because no simulation results existed, so
        /// the mode returns on its own once results appear.
        /// </summary>
        private bool m_TemporarilySwitchedToStandardMode;
        // Shared dictionary to preserve column sizes across instances of this controller
        private static readonly Dictionary<GanttChartDimensionType, int> s_SavedDimensions = new Dictionary<GanttChartDimensionType, int>();
        private const string PROPERTY_NAME_ZOOMLEVEL = "__SRA_ZoomLevel";
        private readonly GanttTimescaleUnit m_TimescaleUnit;
        /// <summary>
        /// The statistics last used to build the probabilistic data; a difference from the schedule
        /// options forces a rebuild.
        /// </summary>
        private DistributionStatistic m_MidPoints;
        private double m_LowerPTail;
        private double m_UpperPTail;
        private GanttChartState m_LastGanttChartState;
        #endregion

        #region Public Properties

        /// <summary>
        /// Gets or sets the SRA schedule.
        /// </summary>
        internal SRASchedule SRASchedule { get; }

        /// <summary>
        /// Gets the gantt chart mode.
        /// </summary>
        internal GanttChartMode GanttChartMode { get; private set; }

        /// <summary>
        /// Gets the current simulation index.
        /// </summary>
        internal int SimIndex { get; private set; }

        private int? RememberedSimIndex { get; set; }

        #endregion

        #region Private Properties

        /// <summary>
        /// The state depends on both the recalc behavior and whether an iteration step is selected,
        /// not on the mode alone: random-value recalc or a selected iteration gives the iteration
        /// states, otherwise the original ones.
        /// </summary>
        private GanttChartState GanttChartState
        {
            get
            {
                // standard mode or reporting with iterations
                if (m_Context.SimulationSettings.StdRecalcBehavior == StandardRecalcBehavior.RandomValues ||
                    m_Context.SimulationResults != null && m_Context.SimulationResults.IterationStepSelection != null)
                {
                    if (GanttChartMode != GanttChartMode.Probabilistic)
                    {
                        return GanttChartState.StandardIteration;
                    }
                    else
                    {
                        return GanttChartState.ProbabilisticIteration;
                    }
                }
                else
                {
                    if (GanttChartMode != GanttChartMode.Probabilistic)
                    {
                        return GanttChartState.StandardOriginal;
                    }
                    else
                    {
                        return GanttChartState.ProbabilisticOriginal;
                    }
                }
            }
        }

        protected override FormPosition DefaultFormPosition => new FormPosition(Screen.FromHandle(m_Context.ExcelHwnd), p_PercentageSize: 0.7);

        #endregion

        #region SRA View Event Handlers

        /// <summary>
        /// Method to synchronize changes in Excel's selection to the Gantt Chart
        /// </summary>
        internal void ExcelSelectionChanged()
        {
            if (m_PreventSynchronizationEvents)
            {
                // Avoid endless loops
                return;
            }
            m_PreventSynchronizationEvents = true;
            try
            {
                UpdateGanttSelectionFromExcel(false);
            }
            finally
            {
                m_PreventSynchronizationEvents = false;
            }
        }

        /// <summary>
        /// Updates the selection in the gantt control from the active cell,
        /// and optionally selects the task row in Excel.
        /// </summary>
        /// <param name="p_SelectRowInExcel">If set to <c>true</c> selects the row in Excel.</param>
        private void UpdateGanttSelectionFromExcel(bool p_SelectRowInExcel)
        {
            var ws = SRASchedule.Settings.TaskTemplateWS.ws;
            // Get a range for the task rows. 
            // Use a zero-height range because we don't know how many rows there are
            var taskRange = SRASchedule.TaskTemplateFields[0].GetXLRange(ws).get_Resize(Int32.MinValue, SRASchedule.TaskTemplateFields.Length);

            // Check if the active cell is within a task row range
            var activeCell = m_Context.ExcelApplication.ActiveCell;
            if (!XLRange.Overlap(activeCell, taskRange))
            {
                // No overlap so exit
                return;
            }

            // The task index is the active cell's row less the first task row; the first task row
            // gives index 0.
            var taskRow = activeCell.Row - taskRange.Row;
            m_View.SetFocusedTask(taskRow);

            // Select the row in Excel
            if (p_SelectRowInExcel)
            {
                // re-create the range as a row range so that Excel is more likely 
                // to select the whole row rather than individual cells
                var taskRowRange1R = taskRange.get_Resize(1, Int32.MinValue);
                var taskRowOffset = taskRowRange1R.get_Offset(taskRow, 0);
                taskRowOffset.SetAsSelection();
            }
        }

        /// <summary>
        /// Method to handle focus of Gantt Chart tasks by selecting task in Excel
        /// </summary>
        /// <param name="p_Sender"></param>
        /// <param name="p_TaskId"></param>
        private void Form_FocusedTaskChanged(object p_Sender, int p_TaskId)
        {
            if (m_PreventSynchronizationEvents)
            {
                // Avoid endless loops
                return;
            }
            // Contextual mode gets no sheet selection, and a negative id means no task is focused.
            if (m_Context.UIMode == InterfaceMode.Contextual ||
                p_TaskId < 0)
            {
                // Not supported in the spreadsheet
                // or no focused task
                return;
            }
            m_PreventSynchronizationEvents = true;
            try
            {
                var ws = SRASchedule.Settings.TaskTemplateWS.ws;
                var taskRange = SRASchedule.TaskTemplateFields[0].GetXLRange(ws);
                if (taskRange == null)
                {
                    // No tasks to activate 
                    return;
                }
                // Resize the taskRange to be a single-row and extended to all columns
                // Then use the task ID to find the row and select it
                var taskRangeVisible = taskRange.get_Resize(1, SRASchedule.TaskTemplateFields.Length).get_Offset(p_TaskId, 0);
                taskRangeVisible.SetAsSelection();
            }
            catch
            {
                // ignore errors here
            }
            finally
            {
                m_PreventSynchronizationEvents = false;
            }
        }
        #endregion

        #region Serialization
        /// <summary>
        /// Updates the data in the dialog box.
        /// </summary>
        public override void UpdateWindow()
        {
            base.UpdateWindow();
            UpdateDataSource(false, true, false);

            // Force a redraw
            Form.Refresh();
        }

        public void UpdateWindowAndRefreshData(Boolean p_UseLastCompletedSimulation = false, Boolean p_RestoreRememberedSimulationIndex = false)
        {
            base.UpdateWindow();

            // A reload is forced in probabilistic or standard iteration state; the original
            // deterministic state keeps its cached data.
            bool bForceData = (GanttChartMode == GanttChartMode.Probabilistic || GanttChartState == GanttChartState.StandardIteration);
            if (p_UseLastCompletedSimulation == true)
            {
                // Only the first switch to the last simulation remembers the earlier index, so
                // repeated calls do not overwrite it with the latest one.
                if (RememberedSimIndex == null)
                {
                    RememberedSimIndex = SimIndex;
                }
                SimIndex = m_Context.SimulationResults.NumCompletedSimulations - 1;
            }
            if (p_RestoreRememberedSimulationIndex == true && RememberedSimIndex != null)
            {
                // The remembered index is clamped because fewer simulations may have completed
                // since; with 3 completed and 5 remembered, index 2 is used.
                SimIndex = Math.Min(RememberedSimIndex.Value, m_Context.SimulationResults.NumCompletedSimulations - 1);
                RememberedSimIndex = null;
            }
            UpdateDataSource(false, true, bForceData);

            // Force a redraw
            Form.Refresh();
        }

        /// <summary>
        /// Updates the data source.
        /// </summary>
        /// <param name="p_ThrowExeptionOnWrongMode">if set to <c>true</c> [p_throw exception on wrong mode].</param>
        /// <param name="p_PreserveScrolling">if set to <see langword="true"/> preserves scrolling.</param>
        private void UpdateDataSource(bool p_ThrowExeptionOnWrongMode = true,
            bool p_PreserveScrolling = true, bool p_ForceUpdateData = true)
        {
            bool bSimulationResults = m_Context[SRASchedule.Workbook].HasSimulationResults ||
                (m_SRAMainObject.OperationState == OperationState.SimulationInProgress && m_Context.SimulationResults != null);
            bool bSimulationResultsIterations =
                bSimulationResults && m_Context.SimulationResults.NumCompletedSimulations > 1;

            // The temporary fallback is undone once results exist, and the data is reloaded in
            // probabilistic mode.
            if (bSimulationResults && m_TemporarilySwitchedToStandardMode)
            {
                GanttChartMode = GanttChartMode.Probabilistic;
                m_TemporarilySwitchedToStandardMode = false;
                p_ForceUpdateData = true;
            }

            if (GanttChartMode == GanttChartMode.Probabilistic)
            {
                if (!bSimulationResults)
                {
                    if (p_ThrowExeptionOnWrongMode)
                    {
                        // Callers that pass false get a quiet fall back to deterministic mode
                        // instead of an error.
                        throw new PalDisplayableException(Localizer.Message("NoSimulationDataException", SRASchedule.Workbook.Name));
                    }
                    else
                    {
                        // Otherwise switch the gantt chart back to non-probabilistic
                        GanttChartMode = GanttChartMode.Standard;
                        m_TemporarilySwitchedToStandardMode = true;
                        p_ForceUpdateData = true;
                    }
                }
            }

            var currentGanttChartState = GanttChartState;

            // check if last gantt chart state is changed
            if (currentGanttChartState != m_LastGanttChartState)
            {
                p_ForceUpdateData = true;
                m_LastGanttChartState = currentGanttChartState;
            }

            m_View.ProbabilisticModeEnabled = bSimulationResults;
            m_View.SimulationSelectionEnabled = (GanttChartMode == GanttChartMode.Probabilistic && bSimulationResultsIterations);

            SRASchedule.UpdateGanttPreferences();

            if (GanttChartMode == GanttChartMode.Probabilistic)
            {
                var prefs = m_Context.Preferences;
                var standardDistbnStatType = prefs.Graphing.GanttMiddlePointMarker;
                if (SRASchedule.Settings.GanttChartOptions.MiddlePointMarker != m_MidPoints ||
                    SRASchedule.Settings.GanttChartOptions.LowerPTail != m_LowerPTail ||
                    SRASchedule.Settings.GanttChartOptions.UpperPTail != m_UpperPTail)
                {
                    m_MidPoints = SRASchedule.Settings.GanttChartOptions.MiddlePointMarker;
                    m_LowerPTail = SRASchedule.Settings.GanttChartOptions.LowerPTail;
                    m_UpperPTail = SRASchedule.Settings.GanttChartOptions.UpperPTail;
                    p_ForceUpdateData = true;
                }
            }

            if (p_ForceUpdateData)
            {
                var sourceRangeChanged = false;
                // The middle point marker is passed twice; sourceRangeChanged comes back true when
                // some tasks lack simulation data.
                var data = SRASchedule.Schedule.GanttTasks(
                    currentGanttChartState, out sourceRangeChanged,
                    this.SimIndex,
                    SRASchedule.Settings.GanttChartOptions.LowerPTail,
                    SRASchedule.Settings.GanttChartOptions.UpperPTail,
                    SRASchedule.Settings.GanttChartOptions.MiddlePointMarker,
                    SRASchedule.Settings.GanttChartOptions.MiddlePointMarker);
                m_View.SetDataSource(data, SRASchedule.DependencySource, currentGanttChartState, p_PreserveScrolling,
                    SimIndex, SRASchedule.InvalidIteration, sourceRangeChanged, SRASchedule.Settings.CalculateCriticalPath);

                if (GanttChartMode == GanttChartMode.Probabilistic && sourceRangeChanged)
                {
                    // Some tasks have null simulation data
                    m_View.WarningMessage = Localizer.Message("NoSimulationStatistics");
                }
                else if (GanttChartMode == GanttChartMode.Probabilistic &&
                         m_Context.SimulationResults.NativeResults.Filters.Enabled &&
                         m_Context.SimulationResults.NativeResults.Filters.ToList().Any(x => x.SimNum == SimIndex && x.FilterType == FilterType.Standard))
                {
                    m_View.WarningMessage = Localizer.Message("StandardFiltersDefined");
                }
                else
                {
                    m_View.WarningMessage = null;
                }
            }

            var workbookName = string.IsNullOrWhiteSpace(SRASchedule.ImportSettings.FileLocation) ? null : System.IO.Path.GetFileName(SRASchedule.ImportSettings.FileLocation);
            // just refresh chart title
            m_View.UpdateWindow(workbookName, SRASchedule.Settings.CalculateCriticalPath);
        }

        #endregion


        #region Private Methods

        /// <summary>
        /// Handles the ChangeChartMode event
        /// </summary>
        /// <param name="p_Sender">The sender.</param>
        /// <param name="p_GanttChartMode">The mode.</param>
        private void Form_ChangeChartMode(object p_Sender, GanttChartMode p_GanttChartMode)
        {
            var forceUpdateData = GanttChartMode != p_GanttChartMode;
            GanttChartMode = p_GanttChartMode;
            m_TemporarilySwitchedToStandardMode = false;
            UpdateDataSource(false, true, forceUpdateData);
        }

        /// <summary>
        /// Handles the change simulation index event.
        /// </summary>
        /// <param name="p_Sender">The sender.</param>
        /// <param name="p_SimIndex">Index of the simulation.</param>
        private void Form_ChangeSimulationIndex(object p_Sender, int p_SimIndex)
        {
            var forceUpdateData = SimIndex != p_SimIndex;
            // An index past the completed simulations is refused, and SimIndex is left unchanged.
            if (p_SimIndex >= m_Context.SimulationResults.NumCompletedSimulations)
            {
                m_Context.DisplayFormError(Form, Localizer.Message("CantChangeSimulation"),
                    p_ContextControl: null);
            }
            else
            {
                SimIndex = p_SimIndex;
                UpdateDataSource(false, true, forceUpdateData);
            }
        }

        /// <summary>
        /// Handles the get task statistics event
        /// </summary>
        /// <param name="p_Sender">The sender</param>
        /// <param name="p_EventArgs">The <see cref="GetTaskStatisticsEventArgs"/> instance containing the event data</param>
        private void Form_GetTaskStatistics(object p_Sender, GetTaskStatisticsEventArgs p_EventArgs)
        {
            p_EventArgs.GanttChartState = GanttChartState;
            p_EventArgs.GanttChartOptions = SRASchedule.Settings.GanttChartOptions;
            p_EventArgs.IsSummary = SRASchedule.Schedule.Tasks.Item(p_EventArgs.TaskId).IsSummary;

            bool statsSelected;
            // Deterministic statistics ignore the simulation index; the other modes read
            // statistics of the selected simulation.
            if (GanttChartMode == GanttChartMode.Standard)
            {
                p_EventArgs.Statistics = SRASchedule.GetTaskStatistics(p_EventArgs.TaskId, out statsSelected);
            }
            else
            {
                p_EventArgs.Statistics = SRASchedule.GetTaskStatistics(p_EventArgs.TaskId, out statsSelected, SimIndex);
            }
            p_EventArgs.InvalidSimulationData = statsSelected;
            p_EventArgs.InvalidIterationData = SRASchedule.InvalidIteration;
        }

        /// <summary>
        /// Handles the Display Gantt Chart Options event
        /// </summary>
        /// <param name="p_Sender">The sender</param>
        /// <param name="p_EventArgs">The <see cref="System.EventArgs"/> instance containing the event data</param>
        private void Form_DisplayGanttChartOptions(object p_Sender, EventArgs p_EventArgs)
        {
            GanttChartOptionsDialogController.Display(m_Context, SRASchedule, Form);
        }

        /// <summary>
        /// Handles the Display Export Gantt Chart event
        /// </summary>
        /// <param name="p_Sender">The sender</param>
        /// <param name="p_EventArgs">The <see cref="GanttChartExportEventArgs"/> instance containing the event data</param>
        private void Form_DisplayExportGanttChart(object p_Sender, GanttChartExportEventArgs p_EventArgs)
        {
            GanttChartExportDialogController.Display(m_Context, SRASchedule, Form, p_EventArgs.Destination, p_EventArgs.SRAGanttControl);
        }

        /// <summary>
        /// Called when the form is closed.
        /// </summary>
        protected override void OnFormClosed()
        {
            base.OnFormClosed();
            // The zoom level is written to the active workbook only when the user changed the
            // timescale unit.
            if (m_TimescaleUnit != m_View.TimescaleUnit)
            {
                var wb = m_Context.ExcelApplication.ActiveWorkbook;
                XLWorkbook.DefinedNameSetStringValue(wb, PROPERTY_NAME_ZOOMLEVEL, m_View.TimescaleUnit.ToString());
            }
            foreach (var kvp in m_View.SavedDimensions)
            {
                // These entries are merged into the static cache, not swapped in, so dimensions
                // missing from this view keep their old values.
                s_SavedDimensions[kvp.Key] = kvp.Value;
            }
        }

        #endregion
    }
}
