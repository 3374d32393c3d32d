using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Defines the SRADataExchangeFormat class
    /// </summary>
    public class SRADataExchangeFormat
    {
        /// <summary>
        /// m_InputArray array from @RISK to be used in the data exchange format
        /// </summary>
        private readonly Array m_InputArray;

        /// <summary>
        /// List of task output columns
        /// </summary>
        private readonly List<string> m_TaskOutputColumns;

        /// <summary>
        /// List of task input columns
        /// </summary>
        private readonly List<string> m_TaskInputColumns;

        /// <summary>
        /// List of resource output columns
        /// </summary>
        private readonly List<string> m_ResourceOutputColumns;

        /// <summary>
        /// List of resource input columns
        /// </summary>
        private readonly List<string> m_ResourceInputColumns;

        /// <summary>
        /// Variable that represents the number of tasks
        /// </summary>
        private readonly int m_TaskCount;

        /// <summary>
        /// Variable that represents the number of resources
        /// </summary>
        private readonly int m_ResourceCount;

        /// <summary>
        /// m_InputTaskData multidimensional array to store input task data
        /// </summary>
        public double[,] g_InputTaskData;

        /// <summary>
        /// m_OutputTaskData multidimensional array to store output task data
        /// </summary>
        public double[,] g_OutputTaskData;

        /// <summary>
        /// m_InputResourceData multidimensional array to store input resource data
        /// </summary>
        public double[,] g_InputResourceData;

        /// <summary>
        /// m_OutputResourceData multidimensional array to store output resource data
        /// </summary>
        public double[,] g_OutputResourceData;

        /// <summary>
        /// Gets input task data object from the @risk data exchange format input sheet
        /// </summary>
        /// <returns>True if any error occurs while getting task data from the ""@risk data exchange format method""</returns>
        private bool CreateInputTaskData(out string p_ErrorMessage)
        {
            p_ErrorMessage = "";
            var l_IsError = false;

            try
            {
                if (g_InputTaskData == null)
                {
                    // Rows are tasks and columns follow m_TaskInputColumns order; a task whose
                    // value is not a double is stored as NaN and reported rather than thrown.
                    g_InputTaskData = new double[m_TaskCount, m_TaskInputColumns.Count()];

                    // Block layout in the flat column: each input column is a block of
                    // TaskIncrement() cells, so task i of column c sits at TaskStartingIndex() + i
                    // + c * (m_TaskCount + 3). With 10 tasks, task 2 of column 1 is at 5 + 2 + 13
                    // = 20.
                    var l_StartingIndex = TaskStartingIndex();

                    for (var l_Counter = 0; l_Counter < m_TaskCount; l_Counter++)
                    {
                        var l_Column = 0;
                        foreach (var l_ColumnName in m_TaskInputColumns)
                        {
                            // The cast yields a value only for a boxed double; integers, strings,
                            // empty cells and null all become NaN here. The array is read with a
                            // second index of 1, so it is expected to be one column wide with that
                            // column at index 1.
                            g_InputTaskData[l_Counter, l_Column] = (m_InputArray.GetValue(l_StartingIndex + l_Column * TaskIncrement(), 1) as double?) ??
                                                                 double.NaN;
                            if (double.IsNaN(g_InputTaskData[l_Counter, l_Column]))
                            {
                                // Each invalid value overwrites the message, so only the last
                                // invalid cell is reported, while every cell is still read.
                                p_ErrorMessage = string.Format("{0} Invalid Task Data Input: Task Index = {1}, ColumnName = {2}, Value = {3} ", MethodBase
                                                              .GetCurrentMethod().Name, l_Counter + 1, l_ColumnName, m_InputArray
                                                              .GetValue(l_StartingIndex + l_Column * TaskIncrement(), 1));
                                l_IsError = true;
                            }
                            l_Column++;
                        }
                        // Moving to the next task shifts every column block by one cell, since
                        // tasks are stored consecutively inside each block.
                        l_StartingIndex++;
                    }
                }
            }
            catch (Exception)
            {
                // Any exception, such as an index outside the input array, marks the iteration
                // invalid; the message carries no detail of the exception.
                l_IsError = true;
            }

            return l_IsError;
        }

        /// <summary>
        /// Gets Original Task output data object from the @risk data exchange format input sheet. These outputs are 
        /// gotten prior to any simulation.
        /// </summary>
        /// <returns>Always false; problems are reported through p_ErrorMessage</returns>
        private bool CreateOutputOriginalTaskData(in SRASchedule p_SRASchedule, out string p_ErrorMessage)
        {
            p_ErrorMessage = "";

            try
            {
                if (g_OutputTaskData == null)
                {
                    // Filled from the schedule's original, pre-simulation values instead of the
                    // flat input column; dates are stored as OLE Automation dates.
                    g_OutputTaskData = new double[m_TaskCount,m_TaskOutputColumns.Count()];
                    var l_StartingIndex = TaskStartingIndex();

                    for (var l_Counter = 0; l_Counter < m_TaskCount; l_Counter++)
                    {
                        var l_Column = 0;
                        foreach (var l_ColumnName in m_TaskOutputColumns)
                        {
                            // Column names not listed here leave their cells at 0, so unknown
                            // output columns are silently zero.
                            switch (l_ColumnName)
                            {
                                case "Duration":
                                    g_OutputTaskData[l_Counter, l_Column] = p_SRASchedule.Schedule.Tasks.Item(l_Counter).DurationOriginal;
                                break;
                                case "StartDate":
                                    g_OutputTaskData[l_Counter, l_Column] = p_SRASchedule.Schedule.Tasks.Item(l_Counter).StartDateOriginal.ToOADate();
                                    break;
                                case "FinishDate":
                                    g_OutputTaskData[l_Counter, l_Column] = p_SRASchedule.Schedule.Tasks.Item(l_Counter).FinishDateOriginal.ToOADate();
                                    break;
                                case "Cost":
                                    g_OutputTaskData[l_Counter, l_Column] = (double)p_SRASchedule.Schedule.Tasks.Item(l_Counter).CostOriginal;
                                    break;
                                case "CriticalPath":
                                    // CriticalPath and CriticalIndex both store 1 for a critical
                                    // task and 0 otherwise.
                                    g_OutputTaskData[l_Counter, l_Column] = Convert.ToInt32(p_SRASchedule.Schedule.Tasks.Item(l_Counter).IsCriticalOriginal);
                                    break;
                                case "EarlyFinish":
                                    g_OutputTaskData[l_Counter, l_Column] = p_SRASchedule.Schedule.Tasks.Item(l_Counter).EarlyFinishOriginal.ToOADate();
                                    break;
                                case "LateFinish":
                                    g_OutputTaskData[l_Counter, l_Column] = p_SRASchedule.Schedule.Tasks.Item(l_Counter).LateFinishOriginal.ToOADate();
                                    break;
                                case "EarlyStart":
                                    g_OutputTaskData[l_Counter, l_Column] = p_SRASchedule.Schedule.Tasks.Item(l_Counter).EarlyStartOriginal.ToOADate();
                                    break;
                                case "LateStart":
                                    g_OutputTaskData[l_Counter, l_Column] = p_SRASchedule.Schedule.Tasks.Item(l_Counter).LateStartOriginal.ToOADate();
                                    break;
                                case "CriticalIndex":
                                    g_OutputTaskData[l_Counter, l_Column] = p_SRASchedule.Schedule.Tasks.Item(l_Counter).IsCriticalOriginal ? 1 : 0;
                                    break;
                            }
                            if (double.IsNaN(g_OutputTaskData[l_Counter, l_Column]))
                            {
                                // The reported Value is read from the input array at the task
                                // input position, not from the schedule value that produced NaN.
                                p_ErrorMessage = string.Format("{0} Invalid Task Data Output: Task Index = {1}, ColumnName = {2}, Value = {3} ",
                                                              MethodBase
                                                              .GetCurrentMethod().Name, l_Counter + 1, l_ColumnName, m_InputArray
                                                              .GetValue(l_StartingIndex + l_Column * TaskIncrement(), 1));
                            }
                            l_Column++;
                        }
                        l_StartingIndex++;
                    }
                }
            }
            catch (Exception l_Ex)
            {
                // The exception message is appended to any earlier message, and the method still
                // returns false, so callers cannot detect failure from the return value.
                p_ErrorMessage += l_Ex.Message;
            }

            return false;
        }

        /// <summary>
        /// Gets the task starting index for the SRA data exchange format
        /// </summary>
        /// <returns>Task starting index</returns>
        private int TaskStartingIndex()
        {
            // Tasks begin at a fixed cell 5, regardless of the number of tasks or columns.
            return 5;
        }

        /// <summary>
        /// Gets the resource starting index for the SRA data exchange format
        /// </summary>
        /// <returns>Resource starting index</returns>
        private int ResourceStartingIndex()
        {
            // The resource section begins after the task section. With 3 task input columns and 10
            // tasks this is 1 + 3 + 3 + 3 + 30 + 3 + 1 = 44. This offset depends on the task input
            // column count rather than on TaskIncrement().
            return 1 +
                              m_TaskInputColumns.Count() + m_TaskInputColumns.Count() + m_TaskInputColumns.Count() + (m_TaskCount * m_TaskInputColumns.Count()) + 3 + 1;
        }

        /// <summary>
        /// Get input resource data object from the @risk data exchange format input sheet
        /// </summary>
        /// <returns>True if any error occurs while getting task data from the ""@risk data exchange format method""</returns>
        private bool CreateInputResourceData(out string p_ErrorMessage)
        {
            p_ErrorMessage = "";
            var l_IsError = false;

            // Unlike the task reader this has no try/catch, so an index outside the input array
            // throws to the caller of the constructor.
            if (g_InputResourceData == null)
            {
                g_InputResourceData = new double[m_ResourceCount, m_ResourceInputColumns.Count()];
                // Same layout as the task section: resource i of column c sits at
                // ResourceStartingIndex() + i + c * (m_ResourceCount + 3).
                var l_StartingIndex = ResourceStartingIndex();

                for (var l_Counter = 0; l_Counter < m_ResourceCount; l_Counter++)
                {
                    var l_Column = 0;
                    foreach (var l_ColumnName in m_ResourceInputColumns)
                    {
                        g_InputResourceData[l_Counter, l_Column] = (m_InputArray.GetValue(l_StartingIndex + l_Column * ResourceIncrement(), 1) as double?) ??
                                                                 double.NaN;
                        if (double.IsNaN(g_InputResourceData[l_Counter, l_Column]))
                        {
                            p_ErrorMessage = string.Format("{0} Invalid Resource Data Input: Resource Index = {1}, ColumnName = {2}, Value = {3}", MethodBase
                                                              .GetCurrentMethod().Name, l_Counter + 1, l_ColumnName, m_InputArray
                                                              .GetValue(l_StartingIndex + l_Column * ResourceIncrement(), 1));
                            l_IsError = true;
                        }
                        l_Column++;
                    }
                    l_StartingIndex++;
                }
            }

            return l_IsError;
        }

        /// <summary>
        /// Gets the task incrementor for the SRA data exchange format
        /// </summary>
        /// <returns>Task incrementor</returns>
        private int TaskIncrement()
        {
            // Each column block holds one cell per task plus three header cells (name, count, and
            // a 1), as written by GetOutputCombinedData.
            return (m_TaskCount + 3);
        }

        /// <summary>
        /// Gets the resource incrementor for the SRA data exchange format
        /// </summary>
        /// <returns>Resource incrementor</returns>
        private int ResourceIncrement()
        {
            return (m_ResourceCount + 3);
        }

        /// <summary>
        /// Main constructor of the class
        /// </summary>
        /// <param name="p_TaskCount">Number of input tasks</param>
        /// <param name="p_ResourceCount">Number of input resources</param>
        /// <param name="p_InputArray">Input array from @RISK data exchange format</param>
        /// <param name="p_TaskInputColumns">List of task input columns</param>
        /// <param name="p_TaskOutputColumns">List of task output columns</param>
        /// <param name="p_ResourceInputColumns">List of resource input columns</param>
        /// <param name="p_ResourceOutputColumns">List of resource output columns</param>
        /// <param name="p_InvalidIteration">True if any iteration is invalid</param>
        /// <param name="p_ErrorMessage">Error messages</param>
        internal SRADataExchangeFormat(Int32 p_TaskCount, Int32 p_ResourceCount, in object p_InputArray,
            List<string> p_TaskInputColumns, List<string> p_TaskOutputColumns, List<string> p_ResourceInputColumns,
            List<string> p_ResourceOutputColumns, out bool p_InvalidIteration, out string p_ErrorMessage, SRASchedule p_SRASchedule, Boolean p_BypassRecalc)
        {
            m_TaskCount = p_TaskCount;
            m_ResourceCount = p_ResourceCount;
            m_InputArray = (Array)p_InputArray;
            m_TaskInputColumns = p_TaskInputColumns;
            m_TaskOutputColumns = p_TaskOutputColumns;
            m_ResourceInputColumns = p_ResourceInputColumns;
            m_ResourceOutputColumns = p_ResourceOutputColumns;

            // With recalculation bypassed, only the original task outputs are built; the input
            // task and resource tables stay null, and p_InvalidIteration is always false.
            if (p_BypassRecalc)
            {
                p_InvalidIteration = CreateOutputOriginalTaskData(in p_SRASchedule, out p_ErrorMessage);
                return;
            }
            
            p_InvalidIteration = CreateInputTaskData(out p_ErrorMessage);

            // Resources are read only when the task input is valid, so an invalid task leaves
            // g_InputResourceData null.
            if (!p_InvalidIteration)
            {
                // This replaces the task message, which is empty at this point because the task
                // input was valid.
                p_InvalidIteration = CreateInputResourceData(out p_ErrorMessage);
            }
        }

        /// <summary>
        /// The function that prepares the output data
        /// </summary>
        /// <param name="p_TaskOutputData">Task output data</param>
        /// <param name="p_ResourceOutputData">Resource output data</param>
        /// <returns>A combined output of task and resource data</returns>
        public Array GetOutputCombinedData(in double[,] p_TaskOutputData, in double[,] p_ResourceOutputData)
        {
            // Layout: one cell for the total column count, then for each task output column a
            // block of name, task count, 1 and one value per task, followed by the same blocks for
            // resource columns. With 2 task columns, 10 tasks, 1 resource column and 4 resources
            // the length is 1 + 2*13 + 1*7 = 34.
            var l_OutputCombinedData = new object[1 + m_TaskOutputColumns.Count() * (3 + m_TaskCount) +
                                                     m_ResourceOutputColumns.Count() * (3 + m_ResourceCount), 1];
            var l_Index = 0;
            l_OutputCombinedData[l_Index, 0] = m_TaskOutputColumns.Count() + m_ResourceOutputColumns.Count();
            l_Index++;

            // Writes the three header cells of each block and skips over its value cells, which
            // are filled in the next loop.
            foreach (var l_OutputColumn in m_TaskOutputColumns)
            {
                l_OutputCombinedData[l_Index, 0] = l_OutputColumn;
                l_Index++;
                l_OutputCombinedData[l_Index, 0] = m_TaskCount;
                l_Index++;
                l_OutputCombinedData[l_Index, 0] = 1;
                l_Index++;
                l_Index += m_TaskCount;
            }

            // First task value of the first block: cell 0 holds the column count and cells 1 to 3
            // hold that block's header.
            l_Index = 4;
            for (var l_Counter = 0; l_Counter < m_TaskCount; l_Counter++)
            {
                var l_Column = 0;
                foreach (var l_TaskOutputColumn in m_TaskOutputColumns)
                {
                    // p_TaskOutputData must have at least m_TaskCount rows and one column per task
                    // output column, in the same order.
                    l_OutputCombinedData[l_Index + l_Column * TaskIncrement(), 0] = p_TaskOutputData.GetValue(l_Counter, l_Column);
                    l_Column++;
                }

                l_Index++;
            }

            l_Index = 1 + m_TaskOutputColumns.Count() * (3 + m_TaskCount);
            // With no resources the resource header cells are left null even though space is
            // reserved for them, since each block still takes 3 cells.
            if (m_ResourceCount != 0)
            {
                foreach (var l_OutputColumn in m_ResourceOutputColumns)
                {
                    l_OutputCombinedData[l_Index, 0] = l_OutputColumn;
                    l_Index++;
                    l_OutputCombinedData[l_Index, 0] = m_ResourceCount;
                    l_Index++;
                    l_OutputCombinedData[l_Index, 0] = 1;
                    l_Index++;
                    l_Index += m_ResourceCount;
                }

                // Skips the task blocks and the three header cells of the first resource block.
                l_Index = 1 + m_TaskOutputColumns.Count() * (3 + m_TaskCount) + 3;
                for (var l_Counter = 0; l_Counter < m_ResourceCount; l_Counter++)
                {
                    var l_Column = 0;
                    foreach (var l_OutputColumn in m_ResourceOutputColumns)
                    {
                        l_OutputCombinedData[l_Index + l_Column * ResourceIncrement(), 0] = p_ResourceOutputData.GetValue(l_Counter, l_Column);
                        l_Column++;
                    }

                    l_Index++;
                }
            }

            return l_OutputCombinedData;
        }
    }
}
