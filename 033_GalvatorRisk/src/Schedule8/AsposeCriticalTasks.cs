/*
 * Exposes only the critical tasks of a flattened task list through the ITasks interface. On
 * construction it scans the shared task list and records the positions of the tasks whose
 * IsCritical flag is true. Enumeration then walks those stored positions, pointing one reusable
 * AsposeTask at each position in turn. Clear drops the position list, so the next GetEnumerator
 * call rebuilds it from the current task data; the owning schedule relies on this after a
 * recalculation.
 */
using Aspose.Tasks;
using System;
using System.Collections;
using System.Collections.Generic;

namespace Galvator.Risk.Schedule8
{
    internal class AsposeCriticalTasks : ITasks
    {
        #region Private variables
        private readonly List<Task> m_TaskList;
        /// <summary>
        /// Positions into m_TaskList, in list order, of the tasks flagged critical. It is null
        /// after Clear until the next enumeration rebuilds it.
        /// </summary>
        private List<int> m_CriticalTaskList;
        private readonly Project m_ParentProject;
        #endregion


        #region Internal Implementation


        public AsposeCriticalTasks(List<Task> p_TaskList, Project p_Project)
        {
            m_TaskList = p_TaskList;
            m_ParentProject = p_Project;
            RebuildCriticalTaskList();
        }

        #region Private implementation

        public void Clear()
        {
            m_CriticalTaskList = null;
        }

        private void RebuildCriticalTaskList()
        {
            Clear();

            m_CriticalTaskList = new List<int>();

            int l_Index = 0;

            foreach (Task l_Task in m_TaskList)
            {
                // The library's nullable flag is cast straight to bool. For example, flags false,
                // true, true over three tasks give positions 1 and 2.
                if ((bool)l_Task.Get<Aspose.Tasks.NullableBool>(Tsk.IsCritical))
                {
                    m_CriticalTaskList.Add(l_Index);
                }

                l_Index++;
            }
        }

        #endregion

        #endregion

        #region Public implementation
        public IEnumerator GetEnumerator()
        {
            // A null list means Clear has run since the last scan, so the flags are read again
            // here rather than returning stale positions.
            if (m_CriticalTaskList == null)
                RebuildCriticalTaskList();

            return new MyEnumerator(m_TaskList, m_CriticalTaskList, m_ParentProject);
        }

        public void Dispose()
        {
        }

        public ITask Item(int index)
        {
            return new AsposeTask(m_TaskList, index, m_ParentProject);
        }


        int ITasks.Count
        {
            get { return m_TaskList.Count; }
        }

        #endregion

        private class MyEnumerator : IEnumerator
        {
            private readonly List<Task> m_TaskList;
            private readonly List<int> m_CriticalTaskList;
            /// <summary>
            /// One AsposeTask is reused for every step. Current moves its Index, so a reference
            /// kept from an earlier step shows the current task after MoveNext.
            /// </summary>
            private readonly AsposeTask m_Task;

            int m_Position = -1;

            public MyEnumerator(List<Task> p_List, List<int> p_CriticalTaskList,Project p_ParentProject)
            {
                m_TaskList = p_List;
                m_CriticalTaskList = p_CriticalTaskList;
                m_Task = new AsposeTask(p_List,p_ParentProject);
            }

            private IEnumerator getEnumerator()
            {
                return this;
            }

            public bool MoveNext()
            {
                m_Position++;
                // The bound is the critical list, not the full task list. With positions {1, 2},
                // MoveNext returns true twice and false on the third call.
                return (m_Position < m_CriticalTaskList.Count);
            }

            public void Reset()
            {
                m_Position = -1;
            }

            public object Current
            {
                get
                {
                    try
                    {
                        // Turns the enumerator's step number into a position in the full task
                        // list.
                        m_Task.Index = m_CriticalTaskList[m_Position];
                        return m_Task;
                    }
                    catch (IndexOutOfRangeException)
                    {
                        throw new InvalidOperationException();
                    }
                }
            }
        }
    }
}
