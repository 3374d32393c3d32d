/*
 * Wraps the full flattened task list as an ITasks collection, in the order the tasks were
 * collected. Item returns a new AsposeTask fixed at the given position. Enumeration visits every
 * position from 0 to Count - 1 with one shared AsposeTask whose Index moves at each step.
 */
using Aspose.Tasks;
using System;
using System.Collections;
using System.Collections.Generic;

namespace Galvator.Risk.Schedule8
{
    internal class AsposeTasks : ITasks
    {
        #region Private variables
        private readonly List<Task> m_TaskList;
        private readonly Project m_ParentProject;
        #endregion


        #region Internal Implementation


        public AsposeTasks(List<Task> p_TaskList, Project p_Project)
        {
            m_TaskList = p_TaskList;
            m_ParentProject = p_Project;
        }

        public IEnumerator GetEnumerator()
        {
            return new MyEnumerator(m_TaskList, m_ParentProject);
        }

        public void Dispose()
        {
        }

        public ITask Item(int index)
        {
            // Each call creates a separate wrapper, so the result stays on its position even while
            // an enumeration is running.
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
            /// <summary>
            /// Reused by every Current call. A reference held across MoveNext shows the newer task.
            /// </summary>
            private readonly AsposeTask m_Task;
            
            int m_Position = -1;

            public MyEnumerator(List<Task> p_List,Project p_Project)
            {
                m_TaskList = p_List;
                m_Task = new AsposeTask(p_List,p_Project);
            }

            private IEnumerator getEnumerator()
            {
                return this;
            }

            public bool MoveNext()
            {
                m_Position++;
                // With four tasks, positions 0 through 3 return true and the fifth call returns
                // false.
                return (m_Position < m_TaskList.Count);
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
                        m_Task.Index = m_Position;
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
