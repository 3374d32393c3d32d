/*
 * Loads a schedule file and lays its tasks out in Excel using three column lists: plain field
 * values, a schedule layout, and a model whose cells are formulas pointing back at the other two.
 * The constructor fixes the column lists and opens the file. Callers then pass a header range, a
 * data range and one column list to InsertTasksIntoWorksheet, which reports progress and can be
 * canceled through delegates. Critical index data per task and simulation is buffered in an array,
 * reset by CleanupCriticalIndexData and copied to a hidden sheet by PersistCriticalIndexData.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Excel = Microsoft.Office.Interop.Excel;
using Microsoft.Office.Interop.Excel;

using Galvator.Risk.Main;
using Galvator.DT.XLUtil;
using Galvator.Risk.SRA.Schedule;
using Galvator.Risk.Simulation;
using Galvator.DT.Simulation;
using DevExpress.XtraEditors;
using System.Text.RegularExpressions;

namespace Galvator.Risk.Schedule
{
    /// <summary>
    /// Wrapper around an imported schedule meant to manipulate the schedule and report probabilistic data
    /// </summary>
    internal class SRASchedule
    {
        /// <summary>
        /// Both the cleanup and persist methods delete any sheet with this name before going
        /// further.
        /// </summary>
        private const string PERSISTED_CRITICAL_DATA_NAME = "ro_SRA_Crit";

        /// <summary>
        /// Each header/data range pair is passed to InsertTasksIntoWorksheet together with its
        /// matching field list.
        /// </summary>
        internal Excel.Range ProjectFieldValHeaderRange { get; set; }

        internal Excel.Range ProjectFieldValRange { get; set; }

        internal Excel.Range ProjectFieldValRange_Compare { get; set; }

        internal Excel.Range ScheduleHeaderRange { get; set; }

        internal Excel.Range ScheduleRange { get; set; }

        internal Excel.Range ModelHeaderRange { get; set; }

        internal Excel.Range ModelRange { get; set; }
        /// <summary>
        /// Its Tasks count sets the rows written on insert and the size of the critical index
        /// buffer.
        /// </summary>
        internal ISchedule Schedule { get; private set; }

        internal SRASettings Settings { get; set; }
        internal String UniqueKey { get; set; }
        internal RiskContext Context { get; set; }

        internal List<TaskColumn> TaskProjectFieldValFields { get; set; }
        internal List<TaskColumn> ScheduleFields { get; set; }
        internal List<TaskColumn> ModelFields { get; set; }

        /// <summary>
        /// Sized (task count × simulation count) rows by 7 columns, matching the A to G block
        /// written to the hidden sheet.
        /// </summary>
        internal double[,] CriticalIndexData { get; set; }

        /// <summary>
        /// Constructor for SRASchedule object.
        /// </summary> 
        internal SRASchedule(RiskContext p_Context, string p_ScheduleLocation, string p_UniqueKey) : 
            this(p_Context, new SRASettings() { FileLocation = p_ScheduleLocation }, p_UniqueKey)
        {
        }
        /// <summary>
        /// The 16 GUID bytes encode to 24 Base64 characters ending in "==". Removing '/', '+' and
        /// '=' leaves at most 22 letters and digits.
        /// </summary>
        internal SRASchedule(RiskContext p_Context, SRASettings p_SRASettings) :
            this(p_Context, p_SRASettings, Regex.Replace(Convert.ToBase64String(Guid.NewGuid().ToByteArray()), "[/+=]", ""))
        {
        }
        /// <summary>
        /// Key, context and settings are checked before the schedule file is opened. The model
        /// references depend on column positions in the other two lists. Schedule!E, F and G are
        /// Duration, Start and Finish as the 5th to 7th ScheduleFields. ProjectFieldVal!B, C and D
        /// are the 2nd to 4th TaskProjectFieldValFields. Reordering either list breaks the model
        /// formulas.
        /// </summary>
        internal SRASchedule(RiskContext p_Context, SRASettings p_SRASettings, string p_UniqueKey)
        {
            if (String.IsNullOrEmpty(p_UniqueKey))
            {
                throw new ArgumentException("UniqueKey");
            }
            Context = p_Context ?? throw new ArgumentException("Context");
            Settings = p_SRASettings ?? throw new ArgumentException("SRASettings");
            UniqueKey = p_UniqueKey;

            // Define the fields that should be inserted into the Task worksheet and the order they should appear in.
            TaskProjectFieldValFields = new List<TaskColumn>()
            {
                new TaskColumn() { HeaderName = "Name", TaskColumnName = TaskColumnNames.Name },
                new TaskColumn() { HeaderName = "Duration", TaskColumnName = TaskColumnNames.Duration },
                new TaskColumn() { HeaderName = "Start", TaskColumnName = TaskColumnNames.StartDate, NumberFormat = ColumnFormat.scheduleDateFormat },
                new TaskColumn() { HeaderName = "Finish", TaskColumnName = TaskColumnNames.EndDate, NumberFormat = ColumnFormat.scheduleDateFormat },
                new TaskColumn() { HeaderName = "Cost", TaskColumnName = TaskColumnNames.Cost },
            };

            // Define the fields that should be inserted into the Task worksheet and the order they should appear in.
            ScheduleFields = new List<TaskColumn>()
            {
                new TaskColumn() { HeaderName = "ID", TaskColumnName = TaskColumnNames.ID },
                new TaskColumn() { HeaderName = "Outline", TaskColumnName = TaskColumnNames.OutlineLevel },
                new TaskColumn() { HeaderName = "Mode", TaskColumnName = TaskColumnNames.TaskMode },
                new TaskColumn() { HeaderName = "Name", TaskColumnName = TaskColumnNames.Name },
                new TaskColumn() { HeaderName = "Duration", TaskColumnName = TaskColumnNames.Duration, SuppressData=true },
                new TaskColumn() { HeaderName = "Start", TaskColumnName = TaskColumnNames.StartDate, SuppressData=true, NumberFormat = ColumnFormat.scheduleDateFormat },
                new TaskColumn() { HeaderName = "Finish", TaskColumnName = TaskColumnNames.EndDate, SuppressData=true, NumberFormat = ColumnFormat.scheduleDateFormat },
                new TaskColumn() { HeaderName = "Predecessors", TaskColumnName = TaskColumnNames.Predecessors },
                new TaskColumn() { HeaderName = "Resource Names", TaskColumnName = TaskColumnNames.ResourceNames },
                new TaskColumn() {HeaderName="Cost", TaskColumnName=TaskColumnNames.Cost},
            };

            // Define the fields that should be inserted into the Task worksheet and the order they should appear in.
            ModelFields = new List<TaskColumn>()
            {
                new TaskColumn() { HeaderName = "Name", TaskColumnName = TaskColumnNames.Name },
                new TaskColumn() { HeaderName = "Duration", 
                    TaskColumnName = TaskColumnNames.Duration, ReferenceName = "Schedule!E", IsOutput=true },
                new TaskColumn() { HeaderName = "Start", TaskColumnName = TaskColumnNames.StartDate, ReferenceName = "Schedule!F",
                    NumberFormat = ColumnFormat.scheduleDateFormat },
                new TaskColumn() { HeaderName = "Finish", TaskColumnName = TaskColumnNames.EndDate, ReferenceName = "Schedule!G",
                    NumberFormat = ColumnFormat.scheduleDateFormat },

                new TaskColumn() { HeaderName = "Duration", TaskColumnName = TaskColumnNames.Duration, 
                    ReferenceName = "ProjectFieldVal!B", IsInput=true },
                new TaskColumn() { HeaderName = "Start", TaskColumnName = TaskColumnNames.StartDate, ReferenceName = "ProjectFieldVal!C",
                    NumberFormat = ColumnFormat.scheduleDateFormat },
                new TaskColumn() { HeaderName = "Finish", TaskColumnName = TaskColumnNames.EndDate, ReferenceName = "ProjectFieldVal!D",
                    NumberFormat = ColumnFormat.scheduleDateFormat },
 
            };

            Schedule = new AsposeSchedule(Settings.FileLocation);
        }

        #region Inserting The Data
        /// <summary>
        /// Writes one header row, then puts every task into an in-memory array that goes back to
        /// p_Range in a single assignment. p_Range must span at least task count rows and column
        /// count columns, since values go into its 1-based Value2 array starting at (1, 1).
        /// </summary>
        internal void InsertTasksIntoWorksheet(Excel.Range p_HeaderRange, Excel.Range p_Range, string p_SheetName,
            UpdateProgressCount p_MaxCountDelegate, UpdateProgressCount p_CurrentCountDelegate,
            UpdateProgressText p_TextDelegate, GetProgressCanceled p_GetCanceledDelegate, List<TaskColumn> p_TaskColumns)
        {
            if (p_HeaderRange == null)
            {
                throw new ArgumentException("Range");
            }
            if (p_Range == null)
            {
                throw new ArgumentException("Range");
            }

            // Each delegate is optional; a null one is skipped.
            if (p_TextDelegate != null)
                p_TextDelegate(p_SheetName);
            if (p_MaxCountDelegate != null)
                p_MaxCountDelegate(Schedule.Tasks.Count);
            if (p_CurrentCountDelegate != null)
                p_CurrentCountDelegate(1);
            // Aims at about a hundred progress reports: 250 tasks give a threshold of 2. Below 100
            // tasks the division gives 0, so the threshold becomes the task count.
            int countThreshold = Schedule.Tasks.Count / 100;
            if (countThreshold == 0)
            {
                countThreshold = Schedule.Tasks.Count;
            }

            int col = 0;
            string[,] headerArray = new string[1, p_TaskColumns.Count];
            foreach (TaskColumn columnName in p_TaskColumns)
            {
                headerArray[0, col] = columnName.HeaderName;
                if (columnName.NumberFormat != ColumnFormat.None)
                {
                    // Formats the whole sheet column at this field's position, counted from
                    // p_Range, before any values arrive.
                    p_Range.get_Range(String.Format("{0}1", Utility.GetExcelColumnName(col + 1)), Type.Missing).EntireColumn.NumberFormat = Utility.GetSRATaskFieldFormat(Context, columnName);
                }
                col++;
            }
            p_HeaderRange.Value2 = headerArray;

            // Filling this array and assigning it once writes all cells in one COM call instead of
            // one call per cell.
            var valArray = (System.Array)p_Range.Value2;
            int row = 1;
            foreach (ITask task in Schedule.Tasks)
            {
                col = 1;
                foreach (TaskColumn columnName in p_TaskColumns)
                {
                    valArray.SetValue(Utility.GetSRATaskFieldValue(task, columnName, row, Settings), row, col);
                    col++;
                }
                row++;
                // row has already advanced, so with threshold 2 the reports follow tasks 1, 3, 5
                // and so on, each sending one more than the tasks done.
                if (row % countThreshold == 0)
                {
                    if (p_CurrentCountDelegate != null)
                        p_CurrentCountDelegate(row);
                    if (p_GetCanceledDelegate!=null)
                        if (p_GetCanceledDelegate())
                        {
                            // Canceling returns before the write-back, so headers and column
                            // formats stay but no task values reach the sheet.
                            return;
                        }
                }
            }
            p_Range.Value2 = valArray;

            // Sends the full task count when the last in-loop report did not fall on the final
            // row.
            if (row % countThreshold != 0)
            {
                if (p_CurrentCountDelegate != null)
                    p_CurrentCountDelegate(Schedule.Tasks.Count);
            }
        }
        #endregion Inserting The Data

        #region Persisting the critical index data on the sheet for later recalcuation

        /// <summary>
        /// With 100 tasks and 1,000 simulations, the new buffer has 100,000 rows.
        /// </summary>
        internal void CleanupCriticalIndexData(Workbook p_Workbook)
        {
            Worksheet sh = XLWorksheet.FromName(p_Workbook, PERSISTED_CRITICAL_DATA_NAME);
            if (sh != null)
            {
                XLWorksheet.DeleteSilently(sh);
            }
            // Resets the buffer to (task count * simulation count) rows by 7 columns, after any
            // old hidden sheet is deleted.
            CriticalIndexData = new double[Schedule.Tasks.Count * Context.SimulationSettings.NumSimulations, 7];
        }

        /// <summary>
        /// The old hidden sheet is always removed, which also frees its name for the new one. A
        /// replacement is created only when TrackCriticalData is set, so turning the setting off
        /// drops previously persisted data.
        /// </summary>
        internal void PersistCriticalIndexData(Workbook p_Workbook)
        {
            // Cleanup before creating new sheet.
            Worksheet sh = XLWorksheet.FromName(p_Workbook, PERSISTED_CRITICAL_DATA_NAME);
            if (sh != null)
            {
                XLWorksheet.DeleteSilently(sh);
            }

            if (Settings.TrackCriticalData) //create a sheet that hold critical values
            {
                sh = p_Workbook.Worksheets.Add(Type.Missing, Type.Missing, Type.Missing, Type.Missing);
                sh.Name = PERSISTED_CRITICAL_DATA_NAME;
                sh.Visible = XlSheetVisibility.xlSheetHidden;
                // The target row count is task count multiplied by simulations, matching
                // CriticalIndexData's row count. Excel fills any extra cells with #N/A and
                // drops any surplus array rows.
                sh.Range["A1", "G" + (Schedule.Tasks.Count * Context.SimulationSettings.NumSimulations).ToString()].Value2 =
                    this.CriticalIndexData;
            }
        }
        #endregion Persisting the critical index data on the sheet for later recalcuation
    }
}
