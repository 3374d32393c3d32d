/*
 * Opens a project file through Aspose.Tasks and exposes it as an ISchedule. The constructor loads
 * the library licence, reads the file, flattens the task tree into one list and takes the
 * resources into another. Those two lists are shared by reference with every task and resource
 * wrapper created later. The Tasks, CriticalTasks and Resources collections are built on first
 * access and then kept. Recalculate reruns the library's scheduling and then empties the cached
 * critical positions, so the next enumeration reflects the new results.
 */
using Aspose.Tasks;
using Aspose.Tasks.Util;
using System;
using System.Collections.Generic;

namespace Galvator.Risk.Schedule8
{
    public class AsposeSchedule : ISchedule
    {
        #region Private variables
        private readonly Project m_Project;
        private List<Task> m_TaskList;
        private List<Resource> m_ResourceList;
        /// <summary>
        /// Set only after SetLicense succeeds.
        /// </summary>
        private bool m_LicenseLoaded;

        private AsposeTasks m_Tasks;
        private AsposeCriticalTasks m_CriticalTasks;
        private AsposeResources m_Resources;

        #endregion

        public AsposeSchedule(string p_FileName)
        {
            
            if (!m_LicenseLoaded)
                LoadAsposeLicense();

            // The licence is loaded before this point, so it is already applied when the file is
            // read.
            m_Project = new Project(p_FileName);

            //This projects all the sub-tasks into a list regardless of level
            ChildTasksCollector l_TasksCollector = new ChildTasksCollector();
            // Walks the tree from the root task, starting at depth 0, and the collector gathers
            // the tasks it visits. Positions in the resulting list are the indexes that every task
            // wrapper uses.
            TaskUtils.Apply(m_Project.RootTask, l_TasksCollector, 0);
            m_TaskList = l_TasksCollector.Tasks;
            l_TasksCollector = null;

            //This converts the Resource collection to a list so it complies with the Schedule API
            m_ResourceList = m_Project.Resources.ToList();
        }

        #region Public implementation

        ITasks ISchedule.Tasks
        {
            get 
            {
                // Built once and reused, so every caller shares the same wrapper over m_TaskList.
                if (m_Tasks == null)
                    m_Tasks = new AsposeTasks(m_TaskList, m_Project);

                return m_Tasks;
            }
        }

        ITasks ISchedule.CriticalTasks
        {
            get
            {
                // Construction scans the task list once for critical flags. Later changes are
                // picked up only after Recalculate clears the cached positions.
                if (m_CriticalTasks == null)
                    m_CriticalTasks = new AsposeCriticalTasks(m_TaskList, m_Project);

                return m_CriticalTasks;
            }
        }

        IResources ISchedule.Resources
        {
            get
            {
                if (m_Resources == null)
                    m_Resources = new AsposeResources(m_ResourceList);

                return m_Resources;
            }
        }

        public void Dispose()
        {
        }

        void ISchedule.SetCalculationMode(CalculationMode p_CalculationMode)
        {
            // Maps this library's enum onto Aspose's enum member by member. An undefined value
            // throws.
            switch (p_CalculationMode)
            {
                case CalculationMode.Automatic:
                    m_Project.CalculationMode = Aspose.Tasks.CalculationMode.Automatic;
                    break;
                case CalculationMode.Manual:
                    m_Project.CalculationMode = Aspose.Tasks.CalculationMode.Manual;
                    break;
                case CalculationMode.None:
                    m_Project.CalculationMode = Aspose.Tasks.CalculationMode.None;
                    break;
                default:
                    throw new ArgumentOutOfRangeException("CalculationMode");
            }
        }

        CalculationMode ISchedule.GetCalculationMode() 
        {
            switch (m_Project.CalculationMode)
            {
                case (Aspose.Tasks.CalculationMode.Automatic):
                    return CalculationMode.Automatic;

                case (Aspose.Tasks.CalculationMode.Manual):
                    return CalculationMode.Manual;
                
                case (Aspose.Tasks.CalculationMode.None):
                    return CalculationMode.None;

                default:
                    throw new ArgumentOutOfRangeException("CalculationMode");
            }
        }

        public void Recalculate() 
        {
            // Task values are recalculated first, then resource fields and resource start and
            // finish. The critical-task cache is cleared last, after the critical flags it is
            // built from have been updated.
            m_Project.Recalculate();
            m_Project.RecalculateResourceFields();
            m_Project.RecalculateResourceStartFinish();
            ClearCriticalTaskList();
        }

        #endregion

        #region Private implementation

        private void ClearCriticalTaskList()
        {
            // There is nothing to clear if CriticalTasks has never been read.
            if (m_CriticalTasks!=null)
                m_CriticalTasks.Clear();
        }

        /// <summary>
        /// Load the license for Aspose runtime
        /// </summary>
        private void LoadAsposeLicense()
        {
            // Any failure, such as a missing licence file, is replaced by an ApplicationException,
            // so the original exception details are not passed on.
            try
            {
                Aspose.Tasks.License l_AsposeLic = new Aspose.Tasks.License();
                l_AsposeLic.SetLicense("Aspose.Tasks.NET.lic");
                m_LicenseLoaded = true;
            }
            catch
            {
                throw new System.ApplicationException("Aspose License");
            }
        }

        #endregion
    }
}
