/*
 * Wraps each task node in a GanttTask, pairing it by position with the matching probabilistic
 * entry when that list is given.
 */
using Aspose.Tasks;
using System.Collections.Generic;

namespace Galvator.Risk.Schedule
{
    public class GanttTasks
    {
        readonly List<IGanttTask> m_GanttTaskList;

        public GanttTasks(ITasks p_TaskNodeList, List<ProbabilisticData> p_ProbabilisticData = null)
        {
            m_GanttTaskList = new List<IGanttTask>();
            int i = 0;
            foreach (TaskNode taskNode in p_TaskNodeList)
            {
                // The probabilistic list must hold at least as many entries as there are tasks.
                m_GanttTaskList.Add(new GanttTask(taskNode, (p_ProbabilisticData != null) ? p_ProbabilisticData[i] : null));
                i = i + 1;
            }
        }

        public List<IGanttTask> ToList()
        {
            // Returns the internal list itself, not a copy.
            return m_GanttTaskList;
        }
    }
}
