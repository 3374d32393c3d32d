/*
 * Wraps one schedule file loaded through Aspose.Tasks behind the ISchedule interface used by the
 * risk analysis code. The constructor loads the file, taking a Primavera project uid from an XER
 * export flag when there is one. It then flattens all tasks into one list and reads the project
 * name and currency. AsposeSchedule_Finalize must run next: it builds the resource list, the
 * dependency table and the calculation engine, then fills the statistics, and CalculateProject,
 * Tasks and the Gantt methods all rely on what it sets up. Gantt lists are cached per chart state
 * and per simulation index until the cleanup methods drop them. The audit walks every link and
 * then every task, adding one node for each enabled issue it finds.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using System.Diagnostics.Contracts;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using Aspose.Tasks;
using Aspose.Tasks.Saving;
using Aspose.Tasks.Util;
using Microsoft.Office.Interop.Excel;
using Prj = Aspose.Tasks.Prj;
using Tsk = Aspose.Tasks.Tsk;

namespace Galvator.Risk.Schedule
{
    /// <summary>
    /// Adapts a single Aspose Project to ISchedule. Every member reads the same m_Project and the
    /// task list built once in the constructor.
    /// </summary>
    public class AsposeSchedule : ISchedule, IDisposable
    {
        /// <summary>
        /// Assigned only in the constructor and never replaced, so every method works on the same
        /// loaded project.
        /// </summary>
        private readonly Project m_Project = null;
        /// <summary>
        /// Stays null until AsposeSchedule_Finalize creates it, so CalculateProject needs Finalize
        /// to have run first.
        /// </summary>
        private ICalculationEngine m_CalculationEngine = null;
        /// <summary>
        /// Set in AsposeSchedule_Finalize from the file format. The public setter can change it
        /// afterwards, and a later Finalize call overwrites it again.
        /// </summary>
        private ScheduleType m_ScheduleType;
        /// <summary>
        /// Keeps the leading dot as returned by Path.GetExtension, for example ".xer". It is copied
        /// into ScheduleStatistics.
        /// </summary>
        private string m_FileExtension;
        private readonly Object m_Context = null;
        /// <summary>
        /// Flattened list of the root task and all its descendants, built once in the constructor.
        /// The task with Uid 0 is removed unless the project summary task is shown. The audit and
        /// the statistics both iterate it, and its count drives progress reporting.
        /// </summary>
        private readonly List<Task> m_TaskList = null;
        /// <summary>
        /// Filled in AsposeSchedule_Finalize from Project.Resources, minus the resource with Uid 0.
        /// It is null before that call.
        /// </summary>
        private List<Resource> m_ResourceList = null;
        /// <summary>
        /// This is an instance field that starts false, so the check in the constructor is true for
        /// each new instance and the license is set each time an AsposeSchedule is created.
        /// </summary>
        private bool m_LicenseLoaded = false;

        //GanttTasks
        private List<IGanttTask> m_GanttTasks_StandardOriginal = null;
        /// <summary>
        /// Built lazily on the first StandardIteration request and reset to null by
        /// CleanupGanttIterationData, so the next request rebuilds it.
        /// </summary>
        private List<IGanttTask> m_GanttTasks_StandardIteration = null;
        /// <summary>
        /// Probabilistic Gantt lists keyed by simulation index, each stored with its invalid-data
        /// flag. Only CleanupGanttSimulationData empties this cache.
        /// </summary>
        private readonly Dictionary<int, GanttCache> m_GanttTasks_ProbabilisticOriginal = new Dictionary<int, GanttCache>();
        /// <summary>
        /// Same shape as the original cache, but both CleanupGanttSimulationData and
        /// CleanupGanttIterationData empty it.
        /// </summary>
        private readonly Dictionary<int, GanttCache> m_GanttTasks_ProbabilisticIteration = new Dictionary<int, GanttCache>();
        //End - GanttTasks

        private string m_CurrencySymbol;
        private string m_ProjectName;
        private string m_DurationFormat;
        /// <summary>
        /// Fixed in the constructor: true for every Primavera file, otherwise taken from the
        /// project's own ShowProjectSummaryTask setting.
        /// </summary>
        private readonly bool m_ShowProjectSummaryTask;
        private readonly ProbabilisticDataDelegate m_ProbabilisticDataDelegate;
        private readonly LocalizeWorkContourDelegate m_LocalizeWorkContourDelegate;
        private readonly DebugLogDelegate m_DebugLogDelegate;
        /// <summary>
        /// Never assigned in this class. It is handed by reference to the HybridCalculationEngine
        /// constructor, and the Tasks property and every GanttTasks build read it.
        /// </summary>
        private TaskNodeList m_TaskNodeList = null;
        /// <summary>
        /// The setter replaces the type detected from the file, and AsposeSchedule_Finalize
        /// reassigns it from the file again.
        /// </summary>
        public ScheduleType ScheduleType
        {
            get { return m_ScheduleType; }
            set { m_ScheduleType = value; }
        }

        /// <summary>
        /// Filled by AsposeSchedule_Finalize with one row per task link. It stays null until then
        /// unless a caller sets it.
        /// </summary>
        public DataTable DependencySource { get; set; }

        /// <summary>
        /// Created in the constructor so it exists before the statistics pass and the audit write
        /// into it.
        /// </summary>
        public ScheduleStatistics ScheduleStatistics { get; set; }

        /// <summary>
        /// Passed by reference to the calculation engine's constructor and returned as is through
        /// ISchedule.AvailableCustomFields.
        /// </summary>
        AvailableCustomFields m_AvailableCustomFields = null;

        /// <summary>
        /// Initialised from the project's Name field in the constructor. Setting it changes only
        /// this wrapper, not the loaded project.
        /// </summary>
        public string ProjectName
        {
            get
            {
                return m_ProjectName;
            }
            set
            {
                m_ProjectName = value;
            }
        }



        /// <summary>
        /// Initialised from the project's CurrencySymbol field in the constructor. A setter change
        /// stays local to this object.
        /// </summary>
        public string CurrencySymbol
        {
            get
            {
                return m_CurrencySymbol;
            }
            set
            {
                m_CurrencySymbol = value;
            }
        }

        /// <summary>
        /// Null until AsposeSchedule_Finalize stores the localised name of the project's duration
        /// unit.
        /// </summary>
        public string DurationFormat
        {
            get
            {
                return m_DurationFormat;
            }
            set
            {
                m_DurationFormat = value;
            }
        }

        /// <summary>
        /// Read-only because the choice is fixed in the constructor, where it also decides whether
        /// the Uid 0 task stays in the task list.
        /// </summary>
        public bool ShowProjectSummaryTask
        {
            get { return m_ShowProjectSummaryTask; }
        }

        /// <summary>
        /// Gives code in the same assembly direct access to the loaded Aspose project. The
        /// calculation modes are read and written through it.
        /// </summary>
        internal Project Project
        {
            get { return m_Project; }
        }

        /// <summary>
        /// Returns 0 at once for any extension other than ".xer". The comparison is exact, so
        /// ".XER" also gives 0. For an XER file it finds the PROJECT table marker, reads the next
        /// line as the field header, then scans the record lines for the first row whose
        /// export_flag column contains "Y" and returns that row's proj_id. For example, with header
        /// columns ["%F","proj_id","export_flag"], the row "%R\t4521\tN" is skipped and
        /// "%R\t4522\tY" returns 4522.
        /// </summary>
        private int ReadXerAndReturnProjectUid(string p_FileName)
        {
            int t_ProjectUid = 0;
            string extension = Path.GetExtension(p_FileName);
            if (extension == ".xer")
            {
                // The whole file is read into memory in one go before any line is examined.
                StreamReader streamReader = new StreamReader(p_FileName);
                // Lines are split only on the CRLF pair, and empty entries are kept so line
                // positions stay aligned.
                string[] lines = streamReader.ReadToEnd().Split(new[] { "\r\n" }, StringSplitOptions.None);
                //Find %T
                string check = "%T\tPROJECT";
                // After the loop, i is the index of the first line containing the PROJECT table
                // marker. Lines i + 1 and i + 2 onward are read relative to it.
                int i = 0;
                foreach (string line in lines)
                {
                    if (line.Contains(check))
                    {
                        break;
                    }
                    i++;
                }
                // Determine column indexing from %F line
                string[] columns = lines[i + 1].Split(new[] { "\t" }, StringSplitOptions.None);
                // Column positions come from the header line, so the same row split can be indexed
                // by field name position whatever column order the export uses.
                int exportProjectColumnIndex = Array.IndexOf(columns, "export_flag");
                int projectUidColumnIndex = Array.IndexOf(columns, "proj_id");
                // Search for %R lines for our schedule results
                int j = i + 2;
                check = "%R\t";
                // The scan stops at the first line that is not a record line, which ends the
                // PROJECT table's rows.
                while (lines[j].Contains(check))
                {
                    string[] rows = lines[j].Split(new[] { "\t" }, StringSplitOptions.None);
                    // Contains is used rather than equality, so any cell holding a "Y" anywhere
                    // counts as flagged.
                    if (rows[exportProjectColumnIndex].Contains("Y"))
                    {
                        // If proj_id does not parse, TryParse sets the result to 0, and 0 is still
                        // returned for the flagged row.
                        Int32.TryParse(rows[projectUidColumnIndex], out t_ProjectUid);
                        streamReader.Close();
                        return t_ProjectUid;
                    }
                    j++;
                }
                streamReader.Close();
            }
            // Reached when the file is not an XER file or no project row is flagged for export. In
            // both cases the value is 0.
            return t_ProjectUid;
        }


        /// <summary>
        /// Loads the file, wires the callbacks and builds the task list. The schedule type field,
        /// the resources, the dependencies and the engine are left for AsposeSchedule_Finalize,
        /// which callers must invoke before calculating or drawing Gantt charts.
        /// </summary>
        public AsposeSchedule(Object p_Context, string p_FileName, ProbabilisticDataDelegate p_ProbabilisticDataDelegate, LocalizeWorkContourDelegate p_LocalizeWorkContourDelegate, DebugLogDelegate p_DebugLogDelegate, SettingsAttributeDelegate p_SettingsDelegate)
        {
            if (!m_LicenseLoaded)
                LoadAsposeLicense();

            // PreserveUids keeps the file's own unique ids, which the audit reports as UniqueID.
            // For non-XER files ReadXerAndReturnProjectUid returns 0 without opening the file.
            m_Project = new Project(p_FileName, new LoadOptions()
            {
                PrimaveraReadOptions = new PrimaveraReadOptions()
                {
                    PreserveUids = true,
                    ProjectUid = ReadXerAndReturnProjectUid(p_FileName)
                }
            });

            m_ProbabilisticDataDelegate = p_ProbabilisticDataDelegate;
            m_LocalizeWorkContourDelegate = p_LocalizeWorkContourDelegate;
            m_DebugLogDelegate = p_DebugLogDelegate;
            m_Context = p_Context;
            // Applying the collector from the root at depth 0 gathers the root task and every
            // descendant into one flat list.
            var childTasksCollector = new ChildTasksCollector();
            TaskUtils.Apply(Project.RootTask, childTasksCollector, 0);
            m_TaskList = childTasksCollector.Tasks;

            // Primavera files always keep the summary task, whatever the project setting says. For
            // other files the project's own flag decides.
            m_ShowProjectSummaryTask = GetScheduleType(p_FileName) == ScheduleType.PrimaveraP6 || m_Project.Get<bool>(Prj.ShowProjectSummaryTask);
            // When no task has Uid 0, FirstOrDefault yields null and List.Remove(null) simply
            // returns false, so nothing changes.
            if (!m_ShowProjectSummaryTask)
                m_TaskList.Remove(m_TaskList.FirstOrDefault(task => task.Get<int>(Tsk.Uid) == 0));

            m_CurrencySymbol = m_Project.Get<string>(Prj.CurrencySymbol);
            m_ProjectName = m_Project.Get<string>(Prj.Name);
            
            // Created here rather than in Finalize, so the statistics object already exists when
            // the statistics pass and the audit run.
            ScheduleStatistics = new ScheduleStatistics(p_SettingsDelegate);
        }

        /// <summary>
        /// Completes setup in a fixed order. Resources come before the engine because the engine's
        /// multithread flag depends on the resource count. The schedule type comes before the
        /// duration format and the engine, which both take it. Statistics run last because they
        /// read the resources and the type.
        /// </summary>
        public void AsposeSchedule_Finalize(in Workbook p_Workbook,
                                                string p_UniqueKey,
                                                TaskTimeUnitType p_TimeUnitType,
                                                string p_FileName,
                                                bool p_MultiThreadCostCalc,
                                                ReconstituteScheduleFileDelegate p_ReconstituteScheduleFileDelegate,
                                                SettingsAttributeDelegate p_SettingsDelegate,
                                                TimeUnitLocalizationDelegate p_TimeUnitLocalizationDelegate,
                                                PredecessorLocalizationDelegate p_PredecessorLocalizationDelegate,
                                                UpdateProgressCountDelegate p_MaxCountDelegate,
                                                UpdateProgressCountDelegate p_CurrentCountDelegate,
                                                UpdateProgressTextDelegate p_TextDelegate,
                                                GetProgressCancelledDelegate p_GetCanceledDelegate,
                                                bool p_IsNewModel,
                                                string p_OriginalFileLocation)
        {
            // Copies the project's resources into a list so the Uid 0 resource can be dropped
            // without changing the project itself.
            m_ResourceList = Project.Resources.ToList();
            // As with tasks, if there is no Uid 0 resource the Remove call receives null and
            // leaves the list unchanged.
            m_ResourceList.Remove(m_ResourceList.FirstOrDefault(resource => resource.Get<int>(Rsc.Uid) == 0));

            // Built before the engine so DependencySource is ready as soon as Finalize returns.
            DependencySource = GetAsposeDependency();

            // Inspects the file's format again rather than reusing the constructor's check, and
            // stores the result for the engine, the audit and the statistics.
            m_ScheduleType = GetScheduleType(p_FileName);
            m_FileExtension = Path.GetExtension(p_FileName);
            // Turns the project's duration unit into a display string through the localisation
            // delegate, using the schedule type just set.
            m_DurationFormat = Utility.ConvertTimeUnitTypeToString(m_Context, m_Project, m_Project.Get<TimeUnitType>(Prj.DurationFormat), p_TimeUnitLocalizationDelegate, m_ScheduleType);

            // Multithreaded cost calculation is requested only when the caller allows it and at
            // least one resource remains after the Uid 0 removal. With zero resources it is off
            // even if the caller passes true. m_TaskNodeList and m_AvailableCustomFields are
            // passed by reference, so the engine constructor can set the fields of this object.
            m_CalculationEngine = new HybridCalculationEngine(in p_Workbook,
                                                                  in m_Project,
                                                                  p_UniqueKey,
                                                                  p_TimeUnitType,
                                                                  m_ScheduleType,
                                                                  m_ResourceList.Count > 0 && p_MultiThreadCostCalc,
                                                                  p_ReconstituteScheduleFileDelegate,
                                                                  ref m_TaskNodeList,
                                                                  m_DebugLogDelegate,
                                                                  m_Context,
                                                                  p_SettingsDelegate,
                                                                  p_TimeUnitLocalizationDelegate,
                                                                  p_PredecessorLocalizationDelegate,
                                                                  p_MaxCountDelegate,
                                                                  p_CurrentCountDelegate,
                                                                  p_TextDelegate,
                                                                  p_GetCanceledDelegate,
                                                                  p_IsNewModel,
                                                                  p_OriginalFileLocation,
                                                                  m_ShowProjectSummaryTask,
                                                                  ref m_AvailableCustomFields);

            // Statistics come last because they need m_ResourceList, m_ScheduleType and
            // m_FileExtension, all set above.
            PopulateScheduleStatistics(p_MaxCountDelegate,
                                       p_CurrentCountDelegate,
                                       p_TextDelegate,
                                       p_GetCanceledDelegate);
        }

        /// <summary>
        /// Fills ScheduleStatistics in one pass over m_TaskList and reports progress roughly every
        /// 1% of tasks. Totals are set before the loop, so a cancellation leaves them complete but
        /// the per-task counters partial.
        /// </summary>
        internal void PopulateScheduleStatistics(UpdateProgressCountDelegate p_MaxCountDelegate,
                                                 UpdateProgressCountDelegate p_CurrentCountDelegate,
                                                 UpdateProgressTextDelegate p_TextDelegate,
                                                 GetProgressCancelledDelegate p_GetCanceledDelegate)
        {
            // Progress maximum is the task count. On an empty list the loop below never runs, so
            // the zero interval computed next is never used in a modulo.
            p_MaxCountDelegate?.Invoke(m_TaskList.Count);

            // Progress starts at 1 before any task is visited.
            p_CurrentCountDelegate?.Invoke(1);

            p_TextDelegate?.Invoke("Populate_Statistics");
            int currentTaskCount = 0;
            // Integer division gives the report step. For 2500 tasks the step is 25, so reports
            // happen at indexes 0, 25, 50 and so on. For 40 tasks the division gives 0, the step
            // becomes 40, and only index 0 is reported.
            int progressInterval = m_TaskList.Count / 100;
            if (progressInterval == 0)
            {
                progressInterval = m_TaskList.Count;
            }

            //Populate statistics
            ScheduleStatistics.ScheduleType = m_ScheduleType;
            // The values from Finalize are copied in so the statistics carry the detected type and
            // extension.
            ScheduleStatistics.FileExtension = m_FileExtension;
            ScheduleStatistics.TaskCount = m_TaskList.Count;
            // Counts resources after the Uid 0 resource has been removed.
            ScheduleStatistics.ResourceCount = m_ResourceList.Count;
            // Counts every link in the project, summary-task links included.
            ScheduleStatistics.LinkCount = m_Project.TaskLinks.Count;
            // Each AnyTaskLink call adds only 0 or 1, so these four counters record whether a link
            // type is present at all, not how many links have it. Because they use +=, running
            // this method twice adds again.
            ScheduleStatistics.FinishToFinishCount += AnyTaskLink(TaskLinkType.FinishToFinish);
            ScheduleStatistics.FinishToStartCount += AnyTaskLink(TaskLinkType.FinishToStart);
            ScheduleStatistics.StartToStartCount += AnyTaskLink(TaskLinkType.StartToStart);
            ScheduleStatistics.StartToFinishCount += AnyTaskLink(TaskLinkType.StartToFinish);
            foreach (var task in m_TaskList)
            {
                // Summary tasks are counted from the flattened list, which includes the project
                // summary task when it is kept.
                if (task.Get<bool>(Tsk.IsSummary))
                {
                    ScheduleStatistics.SummaryCount++;
                }

                // A task counts as in progress once its percent complete is above zero.
                if (task.Get<int>(Tsk.PercentComplete) > 0)
                {
                    ScheduleStatistics.InProgressTaskCount++;
                    // The break makes a task add at most one to the non-flat count, however many
                    // of its assignments use a non-flat contour.
                    foreach (ResourceAssignment resourceAssignment in ((IEnumerable)task.Assignments).Cast<ResourceAssignment>().Where(ra => ra.Get<WorkContourType>(Asn.WorkContour) != WorkContourType.Flat))
                    {
                        ScheduleStatistics.NonFlatWorkContourInProgressCount++;
                        break;
                    }
                }

                // Cancellation is polled only on progress ticks, so with the 40-task example it is
                // checked once, at the first task.
                if (currentTaskCount % progressInterval == 0)
                {
                    p_CurrentCountDelegate?.Invoke(currentTaskCount);
                    if (p_GetCanceledDelegate != null && p_GetCanceledDelegate.Invoke())
                    {
                        //Cancel!
                        return;
                    }
                }

                currentTaskCount++;

            }
        }

        /// <summary>
        /// Builds a table with one row per project link: predecessor Id, successor Id, link type
        /// and lag. The ids are display Ids, not unique ids.
        /// </summary>
        private DataTable GetAsposeDependency()
        {
            DataTable dataTable = new DataTable();
            DataColumn colPredecessorID = new DataColumn("PredecessorID", typeof(int));
            DataColumn colSuccessorID = new DataColumn("SuccessorID", typeof(int));
            DataColumn colTaskLinkType = new DataColumn("TaskLinkType", typeof(TaskLinkType));
            DataColumn colTimeLag = new DataColumn("TimeLag", typeof(TimeSpan));
            dataTable.Columns.AddRange(new[] { colPredecessorID, colSuccessorID, colTaskLinkType, colTimeLag });

            foreach (TaskLink link in m_Project.TaskLinks)
            {
                // LinkLag is stored in tenths of a minute, so dividing by 10 gives minutes. It is
                // integer division, so a stored lag of 4805 becomes 480 minutes. A lag of 4800
                // becomes 480 minutes, which TimeSpan shows as 8 hours.
                Duration duration = m_Project.GetDuration(link.LinkLag / 10, TimeUnitType.Minute);
                dataTable.Rows.Add(link.PredTask.Get<int>(Tsk.Id), link.SuccTask.Get<int>(Tsk.Id), link.LinkType, duration.TimeSpan);
            }
            return dataTable;
        }

        /// <summary>
        /// Returns the node list the engine provides, so it is null before AsposeSchedule_Finalize.
        /// </summary>
        ITasks ISchedule.Tasks
        {
            get
            {
                return m_TaskNodeList;
            }
        }

        /// <summary>
        /// Returns whatever the engine left in the field it received by reference.
        /// </summary>
        AvailableCustomFields ISchedule.AvailableCustomFields
        {
            get
            {
                return m_AvailableCustomFields;
            }
        }

        /// <summary>
        /// Builds a new list on every call with no caching, so the probabilistic delegate runs each
        /// time.
        /// </summary>
        List<IGanttTask> ISchedule.GanttTasksReport(int p_SimIndex, out bool p_InvalidSimulationData, double p_LowerPTail, double p_UpperPTail, object p_LowerMiddlePointMarker, object p_UpperMiddlePointMarker)
        {
            List<IGanttTask> t_GanttTasks = new GanttTasks(m_TaskNodeList, GetProbabilisticResults(p_SimIndex, out p_InvalidSimulationData, p_LowerPTail, p_UpperPTail, p_LowerMiddlePointMarker, p_UpperMiddlePointMarker)).ToList();

            return t_GanttTasks;
        }

        /// <summary>
        /// Returns Gantt rows for the requested chart state. Results are cached: standard lists
        /// once per state, probabilistic lists once per simulation index. On a cache hit the stored
        /// invalid-data flag is reported again, so callers see the same flag as on the first build.
        /// </summary>
        List<IGanttTask> ISchedule.GanttTasks(GanttChartState p_ChartState, out bool p_InvalidSimulationData, int p_SimIndex, double p_LowerPTail, double p_UpperPTail, object p_LowerMiddlePointMarker, object p_UpperMiddlePointMarker)
        {
            p_InvalidSimulationData = false;
            switch (p_ChartState)
            {
                case GanttChartState.StandardOriginal:
                    // The standard original list is built once with no probabilistic data. No
                    // cleanup method resets it, so it lasts for the life of this object.
                    if (m_GanttTasks_StandardOriginal == null)
                    {
                        m_GanttTasks_StandardOriginal = new GanttTasks(m_TaskNodeList, null).ToList();
                    }
                    // For standard charts the flag is set to true to mark that there is no
                    // simulation behind the rows.
                    p_InvalidSimulationData = true; //Not a simulation
                    return m_GanttTasks_StandardOriginal;
                case GanttChartState.StandardIteration:
                    // Built the same way as the original list. It differs only in that
                    // CleanupGanttIterationData discards it.
                    if (m_GanttTasks_StandardIteration == null)
                    {
                        m_GanttTasks_StandardIteration = new GanttTasks(m_TaskNodeList, null).ToList();
                    }
                    p_InvalidSimulationData = true; //Not a simulation
                    return m_GanttTasks_StandardIteration;
                case GanttChartState.ProbabilisticOriginal:
                    GanttCache t_GanttCache;
                    // The simulation index is the cache key. A new index triggers the delegate
                    // call, and the result and its flag are stored under that key.
                    if (!m_GanttTasks_ProbabilisticOriginal.TryGetValue(p_SimIndex, out t_GanttCache))
                    {
                        List<IGanttTask> t_ProbabilisticTasks = new GanttTasks(m_TaskNodeList, GetProbabilisticResults(p_SimIndex, out p_InvalidSimulationData, p_LowerPTail, p_UpperPTail, p_LowerMiddlePointMarker, p_UpperMiddlePointMarker)).ToList();
                        t_GanttCache = new GanttCache
                        {
                            GanttTasks = t_ProbabilisticTasks,
                            InvalidSimulationData = p_InvalidSimulationData
                        };
                        // The indexer is used rather than Add, so writing a key that already
                        // exists replaces the entry instead of throwing.
                        m_GanttTasks_ProbabilisticOriginal[p_SimIndex] = t_GanttCache;
                    }
                    else
                    {
                        p_InvalidSimulationData = t_GanttCache.InvalidSimulationData;
                    }

                    return t_GanttCache.GanttTasks;
                case GanttChartState.ProbabilisticIteration:
                    // Reuses the t_GanttCache variable declared in the previous case, which C#
                    // allows because the whole switch shares one scope.
                    if (!m_GanttTasks_ProbabilisticIteration.TryGetValue(p_SimIndex, out t_GanttCache))
                    {
                        List<IGanttTask> t_ProbabilisticTasks = new GanttTasks(m_TaskNodeList, GetProbabilisticResults(p_SimIndex, out p_InvalidSimulationData, p_LowerPTail, p_UpperPTail, p_LowerMiddlePointMarker, p_UpperMiddlePointMarker)).ToList();
                        t_GanttCache = new GanttCache
                        {
                            GanttTasks = t_ProbabilisticTasks,
                            InvalidSimulationData = p_InvalidSimulationData
                        };
                        m_GanttTasks_ProbabilisticIteration[p_SimIndex] = t_GanttCache;
                    }
                    else
                    {
                        p_InvalidSimulationData = t_GanttCache.InvalidSimulationData;
                    }

                    return t_GanttCache.GanttTasks;
                default:
                    // Any chart state not listed above throws. The parameter name reported is the
                    // enum type's name.
                    throw new ArgumentOutOfRangeException(nameof(GanttChartState));
            }
        }
        
        /// <summary>
        /// XER and Primavera P6 XML files map to PrimaveraP6. Every other format Aspose recognises,
        /// MPP and MS Project XML included, maps to MicrosoftProject. This is static because it
        /// only inspects the file.
        /// </summary>
        public static ScheduleType GetScheduleType(String p_FileName)
        {
            ProjectFileInfo info = Project.GetProjectFileInfo(p_FileName);
            if (info.ProjectFileFormat == FileFormat.Xer || info.ProjectFileFormat == FileFormat.PrimaveraP6XML)
            {
                return ScheduleType.PrimaveraP6;
            }
            else
            {
                return ScheduleType.MicrosoftProject;
            }
        }



        /// <summary>
        /// Runs in two passes: first over every link for link issues, then over every task for task
        /// issues. Each enabled check adds its own node, so one task can appear several times. The
        /// settings delegate is asked again for each link or task rather than once up front.
        /// </summary>
        public List<ScheduleAuditNode> GetScheduleAuditResults(object p_ScheduleAuditSettings, EvaluateAuditSettingsDelegate p_EvaluateAuditSettingsDelegate, RetrieveLagThresholdDelegate p_RetrieveLagThresholdDelegate, TimeUnitLocalizationDelegate p_TimeUnitLocalizationDelegate, PredecessorLocalizationDelegate p_PredecessorLocalizationDelegate)
        {
            List<ScheduleAuditNode> p_ScheduleAuditResults = new List<ScheduleAuditNode>();
            // These flags are reset for each task. dateAudit suppresses the start-constraint
            // checks and summaryAudit suppresses the no-successor check.
            bool summaryAudit = false, dateAudit = false; ;
            double t_GoalDaysNegativeLag;

            foreach (TaskLink link in m_Project.TaskLinks)
            {
                // A start-to-finish link is reported against its successor task, with the
                // predecessor given as the related task.
                if (p_EvaluateAuditSettingsDelegate(p_ScheduleAuditSettings, AuditIssueType.StartToFinish))
                {
                    if (link.LinkType == TaskLinkType.StartToFinish)
                    {
                        p_ScheduleAuditResults.Add(new ScheduleAuditNode()
                        {
                            UniqueID = link.SuccTask.Get<int>(Tsk.Uid),
                            ID = link.SuccTask.Get<int>(Tsk.Id),
                            IssueType = AuditIssueType.StartToFinish,
                            Name = link.SuccTask.Get<string>(Tsk.Name),
                            Value = Utility.GetTaskPredDisplay(m_Context, m_Project, link, p_TimeUnitLocalizationDelegate, p_PredecessorLocalizationDelegate, m_ScheduleType, true),
                            FieldContents = Utility.GetTaskPredDisplayList(m_Context, m_Project, link.SuccTask, m_Project.TaskLinks, p_TimeUnitLocalizationDelegate, p_PredecessorLocalizationDelegate, m_ScheduleType, true),
                            RelatedTaskID = link.PredTask.Get<int>(Tsk.Id),
                            RelatedTaskName = link.PredTask.Get<string>(Tsk.Name)
                        });
                    }
                }

                if (p_EvaluateAuditSettingsDelegate(p_ScheduleAuditSettings, AuditIssueType.NegativeLags))
                {
                    // The lag is turned from tenths of a minute into minutes, then into days with
                    // Duration.Convert, so the thresholds below are in days.
                    Duration t_Duration = m_Project.GetDuration(link.LinkLag / 10, TimeUnitType.Minute);
                    t_Duration = t_Duration.Convert(TimeUnitType.Day);
                    t_GoalDaysNegativeLag = t_Duration.ToDouble();

                    // The threshold is supplied as a positive number and negated here. With a
                    // threshold of 5, a lag of -6 days is reported, while a lag of -5 days is not.
                    if (t_GoalDaysNegativeLag < p_RetrieveLagThresholdDelegate(p_ScheduleAuditSettings, AuditIssueType.NegativeLags) * -1)
                    {
                        p_ScheduleAuditResults.Add(new ScheduleAuditNode()
                        {
                            UniqueID = link.SuccTask.Get<int>(Tsk.Uid),
                            ID = link.SuccTask.Get<int>(Tsk.Id),
                            IssueType = AuditIssueType.NegativeLags,
                            Name = link.SuccTask.Get<string>(Tsk.Name),
                            Value = Utility.FormatLagDisplay(m_Context, m_Project, link, p_TimeUnitLocalizationDelegate, m_ScheduleType),
                            FieldContents = Utility.GetTaskPredDisplayList(m_Context, m_Project, link.SuccTask, m_Project.TaskLinks, p_TimeUnitLocalizationDelegate, p_PredecessorLocalizationDelegate, m_ScheduleType, true),
                            RelatedTaskID = link.PredTask.Get<int>(Tsk.Id),
                            RelatedTaskName = link.PredTask.Get<string>(Tsk.Name)
                        });
                    }
                }

                if (p_EvaluateAuditSettingsDelegate(p_ScheduleAuditSettings, AuditIssueType.PositiveLags))
                {
                    Duration t_Duration = m_Project.GetDuration(link.LinkLag / 10, TimeUnitType.Minute);
                    t_Duration = t_Duration.Convert(TimeUnitType.Day);

                    // The comparison is strict: with a threshold of 10, a lag of 12 days is
                    // reported but a lag of exactly 10 days is not.
                    if (t_Duration.ToDouble() > p_RetrieveLagThresholdDelegate(p_ScheduleAuditSettings, AuditIssueType.PositiveLags))
                    {
                        p_ScheduleAuditResults.Add(new ScheduleAuditNode()
                        {
                            UniqueID = link.SuccTask.Get<int>(Tsk.Uid),
                            ID = link.SuccTask.Get<int>(Tsk.Id),
                            IssueType = AuditIssueType.PositiveLags,
                            Name = link.SuccTask.Get<string>(Tsk.Name),
                            Value = Utility.FormatLagDisplay(m_Context, m_Project, link, p_TimeUnitLocalizationDelegate, m_ScheduleType),
                            FieldContents = Utility.GetTaskPredDisplayList(m_Context, m_Project, link.SuccTask, m_Project.TaskLinks, p_TimeUnitLocalizationDelegate, p_PredecessorLocalizationDelegate, m_ScheduleType, true),
                            RelatedTaskID = link.PredTask.Get<int>(Tsk.Id),
                            RelatedTaskName = link.PredTask.Get<string>(Tsk.Name)
                        });
                    }
                }

                if (p_EvaluateAuditSettingsDelegate(p_ScheduleAuditSettings, AuditIssueType.OutOfSequence))
                {
                    // Links whose predecessor has Id 0 or 1 are skipped by the out-of-sequence
                    // check.
                    if (link.PredTask.Get<int>(Tsk.Id) > 1)
                    {
                        //  Finish-Start (Start will be later than previous task finish) - no predecessors
                        if (link.LinkType == TaskLinkType.FinishToStart)
                        {
                            // Only finish-to-start links are tested, and a link is reported when
                            // the predecessor starts later than its successor.
                            if (link.PredTask.Get<DateTime>(Tsk.Start) > link.SuccTask.Get<DateTime>(Tsk.Start))
                            {
                                p_ScheduleAuditResults.Add(new ScheduleAuditNode()
                                {
                                    UniqueID = link.SuccTask.Get<int>(Tsk.Uid),
                                    ID = link.SuccTask.Get<int>(Tsk.Id),
                                    IssueType = AuditIssueType.OutOfSequence,
                                    Name = link.SuccTask.Get<string>(Tsk.Name),
                                    Value = Utility.GetTaskPredDisplay(m_Context, m_Project, link, p_TimeUnitLocalizationDelegate, p_PredecessorLocalizationDelegate, m_ScheduleType, true),
                                    FieldContents = Utility.GetTaskPredDisplayList(m_Context, m_Project, link.SuccTask, m_Project.TaskLinks, p_TimeUnitLocalizationDelegate, p_PredecessorLocalizationDelegate, m_ScheduleType, true),
                                    RelatedTaskID = link.PredTask.Get<int>(Tsk.Id),
                                    RelatedTaskName = link.PredTask.Get<string>(Tsk.Name)
                                });
                            }
                        }
                    }
                }//out of seq
            }

            // Task pass. It iterates m_TaskList, so the Uid 0 summary task is audited only when it
            // was kept.
            foreach (var task in m_TaskList)
            {
                summaryAudit = false;
                dateAudit = false;
                if (p_EvaluateAuditSettingsDelegate(p_ScheduleAuditSettings, AuditIssueType.ContainsManualTask))
                {
                    // Tsk.IsManual holds a NullableBool, which is cast explicitly to bool before
                    // the test.
                    if ((bool)task.Get<NullableBool>(Tsk.IsManual))
                    {

                        p_ScheduleAuditResults.Add(new ScheduleAuditNode()
                        {
                            UniqueID = task.Get<int>(Tsk.Uid),
                            ID = task.Get<int>(Tsk.Id),
                            IssueType = AuditIssueType.ContainsManualTask,
                            Name = task.Get<string>(Tsk.Name)
                        });
                    }
                }
                if (p_EvaluateAuditSettingsDelegate(p_ScheduleAuditSettings, AuditIssueType.ContainsSubProject))
                {
                    if (task.Get<bool>(Tsk.IsSubproject))
                    {
                        p_ScheduleAuditResults.Add(new ScheduleAuditNode()
                        {
                            UniqueID = task.Get<int>(Tsk.Uid),
                            ID = task.Get<int>(Tsk.Id),
                            IssueType = AuditIssueType.ContainsSubProject,
                            Name = task.Get<string>(Tsk.Name),
                            Value = task.Get<string>(Tsk.SubprojectName)
                        });
                    }
                }
                if (p_EvaluateAuditSettingsDelegate(p_ScheduleAuditSettings, AuditIssueType.InProgressNonFlat))
                {
                    if (task.Get<int>(Tsk.PercentComplete) > 0)
                    {
                        // The break limits this check to one node per task. That node shows the
                        // localised contour of the first non-flat assignment found.
                        foreach (ResourceAssignment resourceAssignment in task.Assignments)
                        {
                            if (resourceAssignment.Get<WorkContourType>(Asn.WorkContour) != WorkContourType.Flat)
                            {
                                p_ScheduleAuditResults.Add(new ScheduleAuditNode()
                                {
                                    UniqueID = task.Get<int>(Tsk.Uid),
                                    ID = task.Get<int>(Tsk.Id),
                                    IssueType = AuditIssueType.InProgressNonFlat,
                                    Name = task.Get<string>(Tsk.Name),
                                    Value = string.Format("{0}%", task.Get<int>(Tsk.PercentComplete)),
                                    FieldContents = m_LocalizeWorkContourDelegate.Invoke(m_Context, Utility.ConvertWorkContourTypeFromAspose(resourceAssignment.Get<Aspose.Tasks.WorkContourType>(Asn.WorkContour)))
                                });
                                break;
                            }
                        }
                    }
                }

                // Summary tasks are exempt from the no-predecessor check.
                if (!task.Get<bool>(Tsk.IsSummary))
                {
                    if (p_EvaluateAuditSettingsDelegate(p_ScheduleAuditSettings, AuditIssueType.NoPredecessor))
                    {
                        // Tasks with Id 0 or 1 are exempt. A reported task sets dateAudit, which
                        // skips the start-constraint checks below for that task.
                        if ((task.Get<int>(Tsk.Id) > 1) && (task.Predecessors.Count == 0))
                        {
                            dateAudit = true;
                            p_ScheduleAuditResults.Add(new ScheduleAuditNode()
                            {
                                UniqueID = task.Get<int>(Tsk.Uid),
                                ID = task.Get<int>(Tsk.Id),
                                IssueType = AuditIssueType.NoPredecessor,
                                Name = task.Get<string>(Tsk.Name)
                            });
                        }
                    }
                }

                // Start-constraint checks run only for Id above 1 and only when the task was not
                // just reported for having no predecessor. dateAudit becomes true only if that
                // check is enabled and the task matched it.
                if (task.Get<int>(Tsk.Id) > 1)
                {
                    if (dateAudit == false)
                    {
                        if (p_EvaluateAuditSettingsDelegate(p_ScheduleAuditSettings, AuditIssueType.StartNoEarlierThan))
                        {
                            //  Start No Earlier Than; Must Start On ; Start No Later Than;
                            if (task.Get<ConstraintType>(Tsk.ConstraintType) == ConstraintType.StartNoEarlierThan)
                            {
                                //flag - 4 - Start No Earlier Than
                                p_ScheduleAuditResults.Add(new ScheduleAuditNode()
                                {
                                    UniqueID = task.Get<int>(Tsk.Uid),
                                    ID = task.Get<int>(Tsk.Id),
                                    IssueType = AuditIssueType.StartNoEarlierThan,
                                    Name = task.Get<string>(Tsk.Name),
                                    Value = task.Get<DateTime>(Tsk.ConstraintDate).ToShortDateString()
                                });
                            }
                        }

                        if (p_EvaluateAuditSettingsDelegate(p_ScheduleAuditSettings, AuditIssueType.MustStartOn))
                        {
                            if (task.Get<ConstraintType>(Tsk.ConstraintType) == ConstraintType.MustStartOn)
                            {
                                //flag //2 - Must Start On
                                p_ScheduleAuditResults.Add(new ScheduleAuditNode()
                                {
                                    UniqueID = task.Get<int>(Tsk.Uid),
                                    ID = task.Get<int>(Tsk.Id),
                                    IssueType = AuditIssueType.MustStartOn,
                                    Name = task.Get<string>(Tsk.Name),
                                    Value = task.Get<DateTime>(Tsk.ConstraintDate).ToShortDateString()
                                });
                            }
                            
                        }
                        if (p_EvaluateAuditSettingsDelegate(p_ScheduleAuditSettings, AuditIssueType.StartNoLaterThan))
                        {
                            if (task.Get<ConstraintType>(Tsk.ConstraintType) == ConstraintType.StartNoLaterThan)
                            {
                                //flag //5 Start No Later Than
                                p_ScheduleAuditResults.Add(new ScheduleAuditNode()
                                {
                                    UniqueID = task.Get<int>(Tsk.Uid),
                                    ID = task.Get<int>(Tsk.Id),
                                    IssueType = AuditIssueType.StartNoLaterThan,
                                    Name = task.Get<string>(Tsk.Name),
                                    Value = task.Get<DateTime>(Tsk.ConstraintDate).ToShortDateString()
                                });
                            }
                        }
                    }
                }

                // Finish-constraint checks apply to every task, summaries and low Ids included.
                // Any match sets summaryAudit, which then skips the no-successor check.
                if (p_EvaluateAuditSettingsDelegate(p_ScheduleAuditSettings, AuditIssueType.FinishNoEarlierThan))
                {
                    if (task.Get<ConstraintType>(Tsk.ConstraintType) == ConstraintType.FinishNoEarlierThan)
                    {
                        //flag 6 - Finish No Earlier Than (FNET)
                        summaryAudit = true;
                        p_ScheduleAuditResults.Add(new ScheduleAuditNode()
                        {
                            UniqueID = task.Get<int>(Tsk.Uid),
                            ID = task.Get<int>(Tsk.Id),
                            IssueType = AuditIssueType.FinishNoEarlierThan,
                            Name = task.Get<string>(Tsk.Name),
                            Value = task.Get<DateTime>(Tsk.ConstraintDate).ToShortDateString()
                        });
                    }
                }//end fnet
                if (p_EvaluateAuditSettingsDelegate(p_ScheduleAuditSettings, AuditIssueType.FinishNoLaterThan))
                {
                    if (task.Get<ConstraintType>(Tsk.ConstraintType) == ConstraintType.FinishNoLaterThan)
                    {
                        //flag 7 Finish No later Than (FNLT)
                        summaryAudit = true;
                        p_ScheduleAuditResults.Add(new ScheduleAuditNode()
                        {
                            UniqueID = task.Get<int>(Tsk.Uid),
                            ID = task.Get<int>(Tsk.Id),
                            IssueType = AuditIssueType.FinishNoLaterThan,
                            Name = task.Get<string>(Tsk.Name),
                            Value = task.Get<DateTime>(Tsk.ConstraintDate).ToShortDateString()
                        });
                    }
                }//end fnlt
                if (p_EvaluateAuditSettingsDelegate(p_ScheduleAuditSettings, AuditIssueType.MustFinishOn))
                {
                    if (task.Get<ConstraintType>(Tsk.ConstraintType) == ConstraintType.MustFinishOn)
                    {
                        //flag 3 - Must Finish On (MFO)
                        summaryAudit = true;
                        p_ScheduleAuditResults.Add(new ScheduleAuditNode()
                        {
                            UniqueID = task.Get<int>(Tsk.Uid),
                            ID = task.Get<int>(Tsk.Id),
                            IssueType = AuditIssueType.MustFinishOn,
                            Name = task.Get<string>(Tsk.Name),
                            Value = task.Get<DateTime>(Tsk.ConstraintDate).ToShortDateString()
                        });
                    }
                } //End MFO

                // No-successor is checked only for non-summary tasks with no finish constraint
                // reported above.
                if (summaryAudit == false)
                {
                    if (!task.Get<bool>(Tsk.IsSummary))
                    {
                        if (p_EvaluateAuditSettingsDelegate(p_ScheduleAuditSettings, AuditIssueType.NoSuccessor))
                        {
                            // The task whose Id equals the list count, less one when the summary
                            // task is kept, is exempt. With 51 listed tasks including the summary
                            // task, Id 50 is exempt. Without the summary task, 50 listed tasks
                            // also exempt Id 50.
                            if (task.Get<int>(Tsk.Id) != m_TaskList.Count() + (m_ShowProjectSummaryTask ? -1 : 0))
                            {
                                if ((task.Successors.Count == 0))
                                {
                                    p_ScheduleAuditResults.Add(new ScheduleAuditNode()
                                    {
                                        UniqueID = task.Get<int>(Tsk.Uid),
                                        ID = task.Get<int>(Tsk.Id),
                                        IssueType = AuditIssueType.NoSuccessor,
                                        Name = task.Get<string>(Tsk.Name)
                                    });
                                }
                            }
                        }
                    }
                } // summarycheck
            } // end foreach task

            // When the full predecessor list is identical to the single value, the field is
            // blanked so the same text is not shown twice.
            foreach (ScheduleAuditNode dr in p_ScheduleAuditResults)
            {
                if (dr.FieldContents == dr.Value)
                    dr.FieldContents = "";
            }


            //Statistics
            ScheduleStatistics.ScheduleAuditIssueCount = p_ScheduleAuditResults.Select(p => p.ID).Distinct().Count();

            // The issue count stored just above counts distinct task Ids, so a task with three
            // issues adds one to it.
            return p_ScheduleAuditResults;
        }



        /// <summary>
        /// The delegate returns a flat array with seven values per task, in this order: start min,
        /// min P value, start mid, finish mid, max P value, finish max and critical index. Dates
        /// arrive as OLE Automation values. The length is expected to be a multiple of seven. For
        /// example, 14 values produce two entries, from indexes 0–6 and 7–13.
        /// </summary>
        public List<ProbabilisticData> GetProbabilisticResults(int p_SimIndex, out bool p_InvalidSimulationData, double p_LowerPTail, double p_UpperPTail, object p_LowerMiddlePointMarker, object p_UpperMiddlePointMarker)
        {
            double[] t_ProbabilisticData = m_ProbabilisticDataDelegate(p_SimIndex, p_LowerPTail, p_UpperPTail, p_LowerMiddlePointMarker, p_UpperMiddlePointMarker);
            List<ProbabilisticData> t_LstProbabilisticData = new List<ProbabilisticData>();
            // Starts false and only ever becomes true: any NaN anywhere marks the whole result as
            // invalid.
            p_InvalidSimulationData = false;

            for (int i = 0; i < t_ProbabilisticData.Length; i++)
            {
                ProbabilisticData t_SrippedTasks = new ProbabilisticData();
                // A NaN date becomes DateTime.MinValue instead of being converted, because
                // FromOADate cannot convert NaN.
                if (double.IsNaN(t_ProbabilisticData[i]))
                {
                    t_SrippedTasks.StartDateMin = DateTime.MinValue;
                    p_InvalidSimulationData = true;
                }
                else
                {
                    t_SrippedTasks.StartDateMin = DateTime.FromOADate(t_ProbabilisticData[i]);
                }

                // The index is advanced by hand six times inside the body. Together with the
                // loop's own increment, each pass consumes exactly seven slots.
                ++i;
                if (double.IsNaN(t_ProbabilisticData[i]))
                {
                    t_SrippedTasks.MinPValue = DateTime.MinValue;
                    p_InvalidSimulationData = true;
                }
                else
                {
                    t_SrippedTasks.MinPValue = DateTime.FromOADate(t_ProbabilisticData[i]);
                }

                ++i;
                if (double.IsNaN(t_ProbabilisticData[i]))
                {
                    t_SrippedTasks.StartMid = DateTime.MinValue;
                    p_InvalidSimulationData = true;
                }
                else
                {
                    t_SrippedTasks.StartMid = DateTime.FromOADate(t_ProbabilisticData[i]);
                }

                ++i;
                if (double.IsNaN(t_ProbabilisticData[i]))
                {
                    t_SrippedTasks.FinishMid = DateTime.MinValue;
                    p_InvalidSimulationData = true;
                }
                else
                {
                    t_SrippedTasks.FinishMid = DateTime.FromOADate(t_ProbabilisticData[i]);
                }

                ++i;
                if (double.IsNaN(t_ProbabilisticData[i]))
                {
                    t_SrippedTasks.MaxPValue = DateTime.MinValue;
                    p_InvalidSimulationData = true;
                }
                else
                {
                    t_SrippedTasks.MaxPValue = DateTime.FromOADate(t_ProbabilisticData[i]);
                }

                ++i;
                if (double.IsNaN(t_ProbabilisticData[i]))
                {
                    t_SrippedTasks.FinishDateMax = DateTime.MinValue;
                    p_InvalidSimulationData = true;
                }
                else
                {
                    t_SrippedTasks.FinishDateMax = DateTime.FromOADate(t_ProbabilisticData[i]);
                }

                ++i;
                if (double.IsNaN(t_ProbabilisticData[i]))
                {
                    // A NaN critical index becomes 0. A valid one is copied as is, without any
                    // conversion.
                    t_SrippedTasks.CriticalIndex = 0;
                    p_InvalidSimulationData = true;
                }
                else
                {
                    t_SrippedTasks.CriticalIndex = t_ProbabilisticData[i];
                }

                t_LstProbabilisticData.Add(t_SrippedTasks);
            }

            return t_LstProbabilisticData;
        }


        /// <summary>
        /// Has no body, so disposing this object releases none of its fields, the loaded project
        /// included.
        /// </summary>
        public void Dispose()
        {
        }

        /// <summary>
        /// Forwards one calculation to the engine, which requires AsposeSchedule_Finalize to have
        /// run. Any exception is logged through the debug delegate and then rethrown, keeping its
        /// original stack trace.
        /// </summary>
        public void CalculateProject(QuickScreenUpdateDelegate p_QuickScreenUpdateDelegate, ColumnAttribute[] p_TaskColumnListInputs, in double[,] p_inputTaskArray, ColumnAttribute[] p_ResourceColumnListInputs, in double[,] p_inputResourceArray, ColumnAttribute[] p_TaskColumnListOutputs, out double[,] p_outputTaskArray, ColumnAttribute[] p_ResourceColumnListOutputs, out double[,] p_outputResourceArray, out bool p_InvalidIteration, out string p_ErrorMessage)
        {
            try
            {
                m_CalculationEngine.CalculateSchedule(p_QuickScreenUpdateDelegate, p_TaskColumnListInputs, in p_inputTaskArray, p_ResourceColumnListInputs, in p_inputResourceArray, p_TaskColumnListOutputs, out p_outputTaskArray, p_ResourceColumnListOutputs, out p_outputResourceArray, out p_InvalidIteration, out p_ErrorMessage);
            }
            catch (Exception ex)
            {
                // GetCurrentMethod().Name yields "CalculateProject", so the log line names this
                // method rather than the engine method that failed.
                string message = $"SRA - {MethodInfo.GetCurrentMethod().Name} failed due to error: {ex.Message}";
                m_DebugLogDelegate.Invoke(m_Context, message);
                throw;
            }
        }

        /// <summary>
        /// The explicit interface member forwards to the public method, so both entry points share
        /// the same logging.
        /// </summary>
        void ISchedule.CalculateProject(QuickScreenUpdateDelegate p_QuickScreenUpdateDelegate, ColumnAttribute[] p_TaskColumnListInputs, in double[,] p_inputTaskArray, ColumnAttribute[] p_ResourceColumnListInputs, in double[,] p_inputResourceArray, ColumnAttribute[] p_TaskColumnListOutputs, out double[,] p_outputTaskArray, ColumnAttribute[] p_ResourceColumnListOutputs, out double[,] p_outputResourceArray, out bool p_InvalidIteration, out string p_ErrorMessage) => CalculateProject(p_QuickScreenUpdateDelegate, p_TaskColumnListInputs, in p_inputTaskArray, p_ResourceColumnListInputs, in p_inputResourceArray, p_TaskColumnListOutputs, out p_outputTaskArray, p_ResourceColumnListOutputs, out p_outputResourceArray, out p_InvalidIteration, out p_ErrorMessage);

        /// <summary>
        /// Drops both probabilistic caches so the next request for any simulation index recomputes
        /// it. The standard caches are kept.
        /// </summary>
        public void CleanupGanttSimulationData()
        {
            m_GanttTasks_ProbabilisticOriginal.Clear();
            m_GanttTasks_ProbabilisticIteration.Clear();
        }

        /// <summary>
        /// Resets only the iteration-side caches. Both original caches survive, so original charts
        /// stay as they were.
        /// </summary>
        public void CleanupGanttIterationData()
        {
            m_GanttTasks_StandardIteration = null;
            m_GanttTasks_ProbabilisticIteration.Clear();
        }

        /// <summary>
        /// Maps each value one to one onto Aspose's calculation mode. Any other value throws.
        /// </summary>
        void ISchedule.SetCalculationMode(CalculationMode p_CalculationMode)
        {
            switch (p_CalculationMode)
            {
                case CalculationMode.Automatic:
                    Project.CalculationMode = Aspose.Tasks.CalculationMode.Automatic;
                    break;
                case CalculationMode.Manual:
                    Project.CalculationMode = Aspose.Tasks.CalculationMode.Manual;
                    break;
                case CalculationMode.None:
                    Project.CalculationMode = Aspose.Tasks.CalculationMode.None;
                    break;
                default:
                    throw new ArgumentOutOfRangeException(nameof(CalculationMode));
            }
        }

        /// <summary>
        /// Reverse of SetCalculationMode. A project mode outside the three known values throws.
        /// </summary>
        CalculationMode ISchedule.GetCalculationMode()
        {
            switch (Project.CalculationMode)
            {
                case Aspose.Tasks.CalculationMode.Automatic:
                    return CalculationMode.Automatic;
                case Aspose.Tasks.CalculationMode.Manual:
                    return CalculationMode.Manual;
                case Aspose.Tasks.CalculationMode.None:
                    return CalculationMode.None;
                default:
                    throw new ArgumentOutOfRangeException(nameof(CalculationMode));
            }
        }
        /// <summary>
        /// Sets the Aspose.Tasks license from the named license file, then records that it has been
        /// loaded.
        /// </summary>
        private void LoadAsposeLicense()
        {
            Aspose.Tasks.License asposeLicense = new Aspose.Tasks.License();
            asposeLicense.SetLicense("Aspose.Tasks.NET.lic");
            m_LicenseLoaded = true;
        }

        /// <summary>
        /// The progress window is shown only above 1000 tasks, so a schedule of exactly 1000 tasks
        /// gets none.
        /// </summary>
        bool ISchedule.ShouldDisplayProgressWindow()
        {
            return m_TaskList.Count > 1000;
        }

        /// <summary>
        /// Explicit interface form that forwards every argument unchanged to the public
        /// AsposeSchedule_Finalize.
        /// </summary>
        void ISchedule.AsposeSchedule_Finalize(in Microsoft.Office.Interop.Excel.Workbook p_Workbook,
                                                   string p_UniqueKey,
                                                   TaskTimeUnitType p_TimeUnitType,
                                                   string p_FileName,
                                                   bool p_MultiThreadCostCalc,
                                                   ReconstituteScheduleFileDelegate p_ReconstituteScheduleFileDelegate,
                                                   SettingsAttributeDelegate p_SettingsDelegate,
                                                   TimeUnitLocalizationDelegate p_TimeUnitLocalizationDelegate,
                                                   PredecessorLocalizationDelegate p_PredecessorLocalizationWrapperDelegate,
                                                   UpdateProgressCountDelegate p_MaxCountDelegate,
                                                   UpdateProgressCountDelegate p_CurrentCountDelegate,
                                                   UpdateProgressTextDelegate p_TextDelegate,
                                                   GetProgressCancelledDelegate p_GetCanceledDelegate,
                                                   bool p_IsNewModel,
                                                   string p_OriginalFileLocation) => AsposeSchedule_Finalize(in p_Workbook,
                                                                                                             p_UniqueKey,
                                                                                                             p_TimeUnitType,
                                                                                                             p_FileName,
                                                                                                             p_MultiThreadCostCalc,
                                                                                                             p_ReconstituteScheduleFileDelegate,
                                                                                                             p_SettingsDelegate,
                                                                                                             p_TimeUnitLocalizationDelegate,
                                                                                                             p_PredecessorLocalizationWrapperDelegate,
                                                                                                             p_MaxCountDelegate,
                                                                                                             p_CurrentCountDelegate,
                                                                                                             p_TextDelegate,
                                                                                                             p_GetCanceledDelegate,
                                                                                                             p_IsNewModel,
                                                                                                             p_OriginalFileLocation);

        /// <summary>
        /// Returns 1 if at least one project link has the given type and 0 otherwise. It stops at
        /// the first match rather than counting.
        /// </summary>
        private int AnyTaskLink(TaskLinkType p_TaskLinkType) => m_Project.TaskLinks.FirstOrDefault(x => x.LinkType == p_TaskLinkType) == null ? 0 : 1;
    }

}
