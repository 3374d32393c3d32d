/*
 * Holds column descriptions in g_Items and exposes filtered views of them: by calculation role, by
 * role combined with task or resource source, and by exact worksheet name for the original and
 * model sheets. Each view is built on its first call and stored in its own private field; later
 * calls return that stored array. g_Items must be assigned before any view is first requested, and
 * a built view does not follow later changes to g_Items. Null entries are skipped, and matches
 * keep their order from g_Items.
 */
using System.Linq;
using Galvator.Core.Common;

namespace Galvator.Risk.Schedule
{
    public class ColumnAttributeList
    {
        /// <summary>
        /// One cache per view: null means not yet built, while an empty array means built with no
        /// matches, so an empty result is not rebuilt on the next call.
        /// </summary>
        private ColumnAttribute[] m_ModelTasks;
        private ColumnAttribute[] m_Inputs;
        private ColumnAttribute[] m_TaskInputs;
        private ColumnAttribute[] m_ResourceInputs;
        private ColumnAttribute[] m_Outputs;
        private ColumnAttribute[] m_ResourceOutputs;
        private ColumnAttribute[] m_TaskOutputs;
        private ColumnAttribute[] m_ModelResources;
        private ColumnAttribute[] m_OriginalResources;
        private ColumnAttribute[] m_OriginalTasks;

        /// <summary>
        /// Source for every view; while it is still null, the Linq Count call in any view throws
        /// ArgumentNullException.
        /// </summary>
        public ColumnAttribute[] g_Items = null;

        // ReSharper disable once UnusedMember.Global
        public ColumnAttribute[] Inputs()
        {
            // With g_Items of [Input/Task, null, Output/Resource, Input/Resource], the result
            // holds the first and fourth items in that order.
            if (m_Inputs == null)
            {
                // Starts empty and grows by one slot per match; each Resize allocates a new array
                // and copies the existing elements, and the match is then written into the new
                // last slot.
                m_Inputs = new ColumnAttribute[0];

                for (int i = 0; i < g_Items.Count(); i++)
                    if (g_Items[i] != null)
                        if (g_Items[i].CalculationType == CalculationType.Input)
                        {
                            System.Array.Resize(ref m_Inputs, m_Inputs.Count() + 1);
                            m_Inputs[m_Inputs.Count() - 1] = g_Items[i];
                        }
            }

            // The cached array itself is returned, so writing into it changes what every later
            // caller receives.
            return m_Inputs;
        }

        // ReSharper disable once UnusedMember.Global
        public ColumnAttribute[] TaskInputs()
        {
            if (m_TaskInputs == null)
            {
                m_TaskInputs = new ColumnAttribute[0];

                // Both Source and CalculationType must match; a task column with role Output is
                // picked up only by TaskOutputs and Outputs.
                for (int i = 0; i < g_Items.Count(); i++)
                    if (g_Items[i] != null)
                        if (g_Items[i].Source == ScheduleSource.Task)
                            if (g_Items[i].CalculationType == CalculationType.Input)
                            {
                                System.Array.Resize(ref m_TaskInputs, m_TaskInputs.Count() + 1);
                                m_TaskInputs[m_TaskInputs.Count() - 1] = g_Items[i];
                            }
            }

            return m_TaskInputs;
        }

        // ReSharper disable once UnusedMember.Global
        public ColumnAttribute[] ResourceInputs()
        {
            if (m_ResourceInputs == null)
            {
                m_ResourceInputs = new ColumnAttribute[0];

                // In the example above, only the fourth item qualifies, since the third is a
                // resource column with role Output.
                for (int i = 0; i < g_Items.Count(); i++)
                    if (g_Items[i] != null)
                        if (g_Items[i].Source == ScheduleSource.Resource)
                            if (g_Items[i].CalculationType == CalculationType.Input)
                            {
                                System.Array.Resize(ref m_ResourceInputs, m_ResourceInputs.Count() + 1);
                                m_ResourceInputs[m_ResourceInputs.Count() - 1] = g_Items[i];
                            }
            }

            return m_ResourceInputs;
        }

        // ReSharper disable once UnusedMember.Global
        public ColumnAttribute[] TaskOutputs()
        {
            if (m_TaskOutputs == null)
            {
                m_TaskOutputs = new ColumnAttribute[0];

                // Same pattern as TaskInputs with the role test switched to Output.
                for (int i = 0; i < g_Items.Count(); i++)
                    if (g_Items[i] != null)
                        if (g_Items[i].Source == ScheduleSource.Task)
                            if(g_Items[i].CalculationType == CalculationType.Output)
                            {
                               System.Array.Resize(ref m_TaskOutputs, m_TaskOutputs.Count() + 1);
                               m_TaskOutputs[m_TaskOutputs.Count() - 1] = g_Items[i];
                            }
            }

            return m_TaskOutputs;
        }

        // ReSharper disable once UnusedMember.Global
        public ColumnAttribute[] ResourceOutputs()
        {
            if (m_ResourceOutputs == null)
            {
                m_ResourceOutputs = new ColumnAttribute[0];

                // In the example above, this returns just the third item.
                for (int i = 0; i < g_Items.Count(); i++)
                    if (g_Items[i] != null)
                        if (g_Items[i].Source == ScheduleSource.Resource)
                            if (g_Items[i].CalculationType == CalculationType.Output)
                            {
                                System.Array.Resize(ref m_ResourceOutputs, m_ResourceOutputs.Count() + 1);
                                m_ResourceOutputs[m_ResourceOutputs.Count() - 1] = g_Items[i];
                            }
            }

            return m_ResourceOutputs;
        }

        // ReSharper disable once UnusedMember.Global
        public ColumnAttribute[] Outputs()
        {
            if (m_Outputs == null)
            {
                m_Outputs = new ColumnAttribute[0];

                // Source is not checked, so the result contains every Output column, task or
                // resource, in g_Items order.
                for (int i = 0; i < g_Items.Count(); i++)
                    if (g_Items[i] != null)
                        if (g_Items[i].CalculationType == CalculationType.Output)
                        {
                            System.Array.Resize(ref m_Outputs, m_Outputs.Count() + 1);
                            m_Outputs[m_Outputs.Count() - 1] = g_Items[i];
                        }
            }

            return m_Outputs;
        }

        // ReSharper disable once UnusedMember.Global
        public ColumnAttribute[] OriginalTasks()
        {
            if (m_OriginalTasks == null)
            {
                m_OriginalTasks = new ColumnAttribute[0];

                for (int i = 0; i < g_Items.Count(); i++)
                {
                    if (g_Items[i] != null)
                    {
                        // Selection uses exact, case-sensitive string equality on WorksheetName
                        // and ignores role and source; a null WorksheetName or one differing in
                        // case never matches.
                        if (g_Items[i].WorksheetName == "Task_Original")
                        {
                            System.Array.Resize(ref m_OriginalTasks, m_OriginalTasks.Count() + 1);
                            m_OriginalTasks[m_OriginalTasks.Count() - 1] = g_Items[i];
                        }
                    }
                }
            }

            return m_OriginalTasks;
        }

        // ReSharper disable once UnusedMember.Global
        public ColumnAttribute[] OriginalResources()
        {
            if (m_OriginalResources == null)
            {
                m_OriginalResources = new ColumnAttribute[0];

                for (int i = 0; i < g_Items.Count(); i++)
                {
                    if (g_Items[i] != null)
                    {
                        // Same worksheet filter as OriginalTasks, keyed on the resource sheet
                        // name.
                        if (g_Items[i].WorksheetName == "Resource_Original")
                        {
                            System.Array.Resize(ref m_OriginalResources, m_OriginalResources.Count() + 1);
                            m_OriginalResources[m_OriginalResources.Count() - 1] = g_Items[i];
                        }
                    }
                }
            }

            return m_OriginalResources;
        }

        // ReSharper disable once UnusedMember.Global
        public ColumnAttribute[] ModelTasks()
        {
            if (m_ModelTasks == null)
            {
                m_ModelTasks = new ColumnAttribute[0];

                for (int i = 0; i < g_Items.Count(); i++)
                {
                    if (g_Items[i] != null)
                    {
                        // A column can appear both here and in the role-based views, since the two
                        // kinds of filter are independent.
                        if (g_Items[i].WorksheetName == "Task_Model")
                        {
                            System.Array.Resize(ref m_ModelTasks, m_ModelTasks.Count() + 1);
                            m_ModelTasks[m_ModelTasks.Count() - 1] = g_Items[i];
                        }
                    }
                }
            }

            return m_ModelTasks;
        }

        // ReSharper disable once UnusedMember.Global
        public ColumnAttribute[] ModelResources()
        {
            if (m_ModelResources == null)
            {
                m_ModelResources = new ColumnAttribute[0];

                for (int i = 0; i < g_Items.Count(); i++)
                {
                    if (g_Items[i] != null)
                    {
                        // Like the other worksheet views, this is built once, so renaming a
                        // column's worksheet afterwards does not move it in or out.
                        if (g_Items[i].WorksheetName == "Resource_Model")
                        {
                            System.Array.Resize(ref m_ModelResources, m_ModelResources.Count() + 1);
                            m_ModelResources[m_ModelResources.Count() - 1] = g_Items[i];
                        }
                    }
                }
            }

            return m_ModelResources;
        }
    }
}
