/*
 * Presents one task of the flattened task list as an ITask, reading and writing the Aspose task at
 * a movable Index on each property access. The parent project supplies schedule context for two
 * operations: turning a number into a library duration and looking up predecessor links.
 * Successors and predecessors are returned as comma-separated task IDs. Enumerators reuse one
 * instance and move its Index, while Item creates a new instance fixed at one position.
 */
using Aspose.Tasks;
using System;
using System.Collections.Generic;
using System.Text;

namespace Galvator.Risk.Schedule8
{
    internal class AsposeTask : ITask
    {
        #region Private variables
        private readonly List<Task> m_TaskList;
        private readonly Project m_ParentProject;

        int ITask.ID
        {
            get { return m_TaskList[Index].Get<int>(Tsk.Id); }
        }

        int ITask.UniqueID
        {
            get { return m_TaskList[Index].Get<int>(Tsk.Uid); }
        }

        string ITask.Name
        {
            get { return m_TaskList[Index].Get(Tsk.Name); }
        }

        DateTime ITask.StartDate
        {
            get { return m_TaskList[Index].Get<DateTime>(Tsk.Start); }
            set { m_TaskList[Index].Set(Tsk.Start, value); }
        }

        DateTime ITask.EndDate
        {
            get { return m_TaskList[Index].Get<DateTime>(Tsk.Finish); }
            set { m_TaskList[Index].Set(Tsk.Finish, value); }
        }

        bool ITask.IsCritical
        {
            // The library's nullable flag is cast directly to bool.
            get { return (bool)m_TaskList[Index].Get<Aspose.Tasks.NullableBool>(Tsk.IsCritical); }
        }

        double ITask.Duration
        {
            get { return m_TaskList[Index].Get<Duration>(Tsk.Duration).ToDouble(); }
            // The setter reads the task's current DurationFormat and asks the project for a
            // duration in that unit. A value of 2 on a task formatted in days therefore becomes
            // two days.
            set { m_TaskList[Index].Set(Tsk.Duration, m_ParentProject.GetDuration(value, m_TaskList[Index].Get<Aspose.Tasks.TimeUnitType>(Tsk.DurationFormat))); }
        }

        TaskTimeUnitType ITask.DurationType
        {
            get
            {
                // Only minute, hour, day, week, month and year are mapped. Any other unit throws.
                switch (m_TaskList[Index].Get<Aspose.Tasks.TimeUnitType>(Tsk.DurationFormat))
                {
                    case (Aspose.Tasks.TimeUnitType.Minute):
                        return TaskTimeUnitType.Minute;

                    case (Aspose.Tasks.TimeUnitType.Hour):
                        return TaskTimeUnitType.Hour;

                    case (Aspose.Tasks.TimeUnitType.Day):
                        return TaskTimeUnitType.Day;

                    case (Aspose.Tasks.TimeUnitType.Week):
                        return TaskTimeUnitType.Week;

                    case (Aspose.Tasks.TimeUnitType.Month):
                        return TaskTimeUnitType.Month;

                    case (Aspose.Tasks.TimeUnitType.Year):
                        return TaskTimeUnitType.Year;
                    default:
                        throw new ArgumentOutOfRangeException("DurationType");
                }
            }
        }

        public string Successors
        {
            get
            {
                string l_ConnectingString = string.Empty;
                // Both branches build the same result: each successor's ID followed by a comma,
                // with the last comma trimmed before returning. Successors with IDs 4, 9 and 12
                // give "4,9,12", and no successors give an empty string.
                if (m_TaskList[Index].Successors.Count > 4)
                {
                    foreach (Task l_SucTask in m_TaskList[Index].Successors)
                    {
                        l_ConnectingString += l_SucTask.Get<int>(Tsk.Id).ToString() + ",";
                    }
                }
                else
                {
                    StringBuilder l_SB = new StringBuilder();
                    foreach (Task l_SucTask in m_TaskList[Index].Successors)
                    {
                        l_SB.Append(l_SucTask.Get<int>(Tsk.Id)).Append(",");
                    }
                    l_ConnectingString = l_SB.ToString();
                }

                return l_ConnectingString.TrimEnd(',');
            }
        }

        public string Predecessors
        {
            get
            {
                string l_ConnectingString = string.Empty;
                // Predecessors come from the project's link lookup rather than from the task
                // itself. Each link's PredTask supplies the ID.
                if (m_ParentProject.GetPredecessors(m_TaskList[Index]).Count > 4)
                {
                    foreach (TaskLink l_PredTask in m_ParentProject.GetPredecessors(m_TaskList[Index]))
                    {
                        l_ConnectingString += l_PredTask.PredTask.Get<int>(Tsk.Id).ToString() + ",";
                    }
                }
                else
                {
                    StringBuilder l_SB = new StringBuilder();
                    foreach (TaskLink l_PredTask in m_ParentProject.GetPredecessors(m_TaskList[Index]))
                    {
                        l_SB.Append(l_PredTask.PredTask.Get<int>(Tsk.Id)).Append(",");
                    }
                    l_ConnectingString = l_SB.ToString();
                }

                // Trimming the trailing comma leaves IDs separated by commas only, for example
                // "2,5".
                return l_ConnectingString.TrimEnd(',');
            }
        }

        public string ResourceNames
        {
            get
            {
                return string.Empty.TrimEnd(',');
            }
        }

        TaskCalcMode ITask.TaskMode
        {
            get
            {
                // A true IsManual flag reports manual mode, and false reports automatic mode.
                if ((bool)m_TaskList[Index].Get<Aspose.Tasks.NullableBool>(Tsk.IsManual))
                    return TaskCalcMode.Manual;
                else
                    return TaskCalcMode.Automatic;
            }
        }

        int ITask.OutlineLevel
        {
            get { return m_TaskList[Index].Get<int>(Tsk.OutlineLevel); }
        }

        string ITask.OutlineNumber
        {
            get { return m_TaskList[Index].Get(Tsk.OutlineNumber); }
        }

        bool ITask.IsSummary
        {
            get { return m_TaskList[Index].Get<bool>(Tsk.IsSummary); }
        }

        decimal ITask.Cost
        {
            get { return m_TaskList[Index].Get<decimal>(Tsk.Cost); }
            set { m_TaskList[Index].Set(Tsk.Cost, value); }
        }

        #endregion


        #region Public Implemenation

        /// <summary>
        /// Leaves Index at -1, so callers must set it before reading any property.
        /// </summary>
        public AsposeTask(List<Task> p_TaskList, Project p_Project)
        {
            m_TaskList = p_TaskList;
            m_ParentProject = p_Project;
        }

        public AsposeTask(List<Task> p_TaskList,int p_Index,Project p_Project)
        {
            m_TaskList = p_TaskList;
            Index = p_Index;
            m_ParentProject = p_Project;
        }

        public void Dispose()
        {
        }

        /// <summary>
        /// Position in m_TaskList that every property reads or writes. The enumerators reassign it
        /// on each step.
        /// </summary>
        public int Index { get; set; } = -1;

        #endregion
    }
}
