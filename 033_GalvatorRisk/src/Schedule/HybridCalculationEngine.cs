/*
 * Loads every task of an Aspose.Tasks project into a shared node list, then builds a second,
 * emptied copy of the schedule that all scheduling utilities work on. The constructor runs one
 * baseline pass, which schedules the nodes, places as-late-as-possible tasks, rolls up summaries
 * and records a critical path. After that, each CalculateSchedule call restores that baseline and
 * applies one row of sampled durations, costs, delays and additional costs per node. It then
 * reschedules, optionally costs the tasks and recomputes the critical path, and writes the results
 * into a two-dimensional double array. Node k, Tasks[k] and m_UniqueIDList[k] always describe the
 * same task. CalculateSchedule depends on the constructor having reached CalculationPrepWork,
 * because that step creates m_CalcProject.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Aspose.Tasks;
using Aspose.Tasks.Util;
using System.Reflection;
using Microsoft.Office.Interop.Excel;
using Environment = System.Environment;

namespace Galvator.Risk.Schedule
{
    /// <summary>
    /// Implements ICalculationEngine by keeping one node list and one emptied calculation project
    /// for its whole life and reusing both on every CalculateSchedule call, so per-iteration state
    /// is reset at the start of each call rather than rebuilt.
    /// </summary>
    internal class HybridCalculationEngine : ICalculationEngine, IDisposable
    {
        #region Public Properties
        /// <summary>
        /// Holds the tasks gathered from the original project; a task's position here is its node
        /// index everywhere else, so the list must not be reordered once the constructor has built
        /// the node list from it.
        /// </summary>
        public List<Task> Tasks
        {
            get { return m_Tasks; }
            set {
                // Unless the project summary task is shown, the task with unique id 0 is removed
                // from the assigned list itself, not from a copy, before it is stored; when no
                // such task exists FirstOrDefault yields null and List.Remove just returns false.
                if(!m_ShowProjectSummaryTask)
                {
                    //Remove project summary task
                    value.Remove(value.FirstOrDefault(task => task.Get<int>(Tsk.Uid) == 0));
                }

                m_Tasks = value; 
            }
        }
        #endregion
        #region Private Variables
        /// <summary>
        /// Engine time unit, converted from the caller's TaskTimeUnitType; it only drives the unit
        /// overrides applied for the PrimaveraP6 schedule type.
        /// </summary>
        private readonly Aspose.Tasks.TimeUnitType m_TimeUnitType;
        private readonly object m_Context;
        /// <summary>
        /// Project-level duration format, used whenever a task's own format is Null and when
        /// converting the summary node's duration.
        /// </summary>
        private readonly TimeUnitType m_ProjectDurationFormat;
        /// <summary>
        /// When false the unique id 0 task is dropped from Tasks; when true node 0 is given the
        /// project-wide start, finish, cost and late dates on every iteration.
        /// </summary>
        private readonly bool m_ShowProjectSummaryTask;
        /// <summary>
        /// Read once from the project and passed unchanged to every CalculateTaskCriticalPath call.
        /// </summary>
        private readonly bool m_ScheduleFromStart;

        private Workbook m_Workbook = null;
        /// <summary>
        /// The original project supplies all task values and unit conversions, while the
        /// calculation project is the emptied copy handed to every scheduling utility.
        /// </summary>
        private Project m_OriginalProject = null;
        private Project m_CalcProject = null;
        private string m_UniqueKey = null;
        /// <summary>
        /// Called by CalculationPrepWork to obtain a schedule file path from the workbook and
        /// unique key whenever the model is not new.
        /// </summary>
        private ReconstituteScheduleFileDelegate m_ReconstituteScheduleFileDelegate = null;
        private DebugLogDelegate m_DebugLogDelegate = null;
        private SettingsAttributeDelegate m_SettingsDelegate = null;
        private TimeUnitLocalizationDelegate m_TimeUnitLocalizationDelegate = null;
        private PredecessorLocalizationDelegate m_PredecessorLocalizationDelegate = null;
        /// <summary>
        /// Created in the constructor with m_QueueSize slots and passed to the per-iteration cost
        /// calculation.
        /// </summary>
        internal QueueController myQueue;
        private List<Aspose.Tasks.Task> m_Tasks = null;
        private Task m_CalcTask = null;
        internal Project m_TemplateProject;
        /// <summary>
        /// One node per entry in Tasks, in the same order; the very same object goes back to the
        /// caller through the constructor's ref parameter and out of GetCalculationResults, so each
        /// iteration's values are visible there.
        /// </summary>
        private TaskNodeList m_TaskNodeList = null;
        /// <summary>
        /// Unique ids in node order, so entry k names node k; the calculation utilities take it
        /// together with the node list.
        /// </summary>
        private List<int> m_UniqueIDList = null;
        /// <summary>
        /// Unique ids of the AsLateAsPossible tasks, in node order, handed to
        /// ProcessAsLateAsPossibleTasks.
        /// </summary>
        private List<int> m_UniqueIDListALAP = null;
        internal Task[] m_CalcTaskParallel = new Task[0];
        /// <summary>
        /// Defaults to the machine's logical processor count, for example 8 on an eight-way
        /// machine, and sizes myQueue.
        /// </summary>
        internal int m_QueueSize = Environment.ProcessorCount;
        internal ChildTasksCollector m_CalcTaskCollectionParallel;
        /// <summary>
        /// Set once CalculationPrepWork has loaded and emptied m_CalcProject; later calls then
        /// return at once.
        /// </summary>
        private Boolean m_PrepWorkCompletedYN = false;
        #endregion

        /// <summary>
        /// Builds the baseline in a fixed order: collect tasks, copy each into a TaskNode, adjust
        /// summary predecessors, build the calculation project, schedule the tree, place
        /// as-late-as-possible tasks, roll up summaries and run a critical path pass that records
        /// original values. Progress goes through the optional delegates and cancellation is
        /// checked between stages. A cancelled run returns with the later stages not done.
        /// </summary>
        public HybridCalculationEngine(in Workbook p_Workbook, in Project p_OriginalProject, string p_UniqueKey, TaskTimeUnitType p_TimeUnitType, ScheduleType p_ScheduleType, bool p_MultiThreadCostCalc, ReconstituteScheduleFileDelegate p_ReconstituteScheduleFileDelegate, ref TaskNodeList p_TaskNodeList, DebugLogDelegate p_DebugLogDelegate, object p_Context, SettingsAttributeDelegate p_SettingsDelegate, TimeUnitLocalizationDelegate p_TimeUnitLocalizationDelegate, PredecessorLocalizationDelegate p_PredecessorLocalizationDelegate, UpdateProgressCountDelegate p_MaxCountDelegate, UpdateProgressCountDelegate p_CurrentCountDelegate, UpdateProgressTextDelegate p_TextDelegate, GetProgressCancelledDelegate p_GetCanceledDelegate, bool p_IsNewModel, string p_OriginalFileLocation, bool p_ShowProjectSummaryTask, ref AvailableCustomFields p_AvailableCustomFields)
        {
            // The original project, workbook, unique key and reconstitute delegate are required,
            // and a null one throws ArgumentException carrying its name; the other delegates and
            // the context are stored as given.
            m_OriginalProject = p_OriginalProject ?? throw new ArgumentException("Original Project");
            m_Workbook = p_Workbook ?? throw new ArgumentException("Workbook");
            m_UniqueKey = p_UniqueKey ?? throw new ArgumentException("UniqueKey");
            m_TimeUnitType = Utility.ConvertTimeUnitTypeToAspose(p_TimeUnitType);
            m_ReconstituteScheduleFileDelegate = p_ReconstituteScheduleFileDelegate ?? throw new ArgumentException("ReconstituteScheduleFileDelegate");
            m_DebugLogDelegate = p_DebugLogDelegate;
            m_Context = p_Context;
            m_SettingsDelegate = p_SettingsDelegate;
            m_TimeUnitLocalizationDelegate = p_TimeUnitLocalizationDelegate;
            m_PredecessorLocalizationDelegate = p_PredecessorLocalizationDelegate;
            m_ShowProjectSummaryTask = p_ShowProjectSummaryTask;

            // Logs the engine name before any other work.
            m_DebugLogDelegate.Invoke(m_Context, "SRA - CalculationEngine: Hybrid");

            ChildTasksCollector tasksCollector = new ChildTasksCollector();
            // Walks the task tree from the root at depth 0; assigning through the Tasks setter
            // then applies the summary-task rule to the collected list.
            TaskUtils.Apply(p_OriginalProject.RootTask, tasksCollector, 0);
            Tasks = tasksCollector.Tasks;
            // Progress is reported every processSize tasks, about once per percent. For example,
            // 250 tasks give 2, so counts 2, 4 and so on up to 250 are sent. Below 100 tasks the
            // division gives 0, which is replaced by the count itself, so 40 tasks report once, at
            // 40. With no tasks the loop never runs, so the modulo below never divides by 0.
            int processSize = Tasks.Count / 100;
            if (processSize == 0)
            {
                processSize = Tasks.Count;
            }
            m_ProjectDurationFormat = m_OriginalProject.Get<TimeUnitType>(Prj.DurationFormat);
            m_ScheduleFromStart = (bool)m_OriginalProject.Get<NullableBool>(Prj.ScheduleFromStart);

            // The caller's ref argument is replaced by a new list and the engine keeps the same
            // reference, so both sides share one list from here on.
            p_TaskNodeList = new TaskNodeList();
            m_TaskNodeList = p_TaskNodeList;
            m_UniqueIDList = new List<int>();
            m_UniqueIDListALAP = new List<int>();
            // Update Text on Detailed status window


            p_TextDelegate?.Invoke("Preparing_Calculation_Engine");
            // Update Max count on Detailed status window
            p_MaxCountDelegate?.Invoke(Tasks.Count);           

            // Assigned before the loop because each pass checks whether any custom fields exist
            // before copying their data into the node.
            p_AvailableCustomFields = Utility.GetAvailableFields(m_OriginalProject);
            
            // copy tasks into a tasknode list
            int i = 0;
            // i counts nodes as they are added, which keeps node i, Tasks[i] and m_UniqueIDList[i]
            // on the same task.
            foreach (Task t in Tasks)
            {
                m_UniqueIDList.Add(t.Get<int>(Tsk.Uid));

                // Only AsLateAsPossible constraints are collected, for the later
                // ProcessAsLateAsPossibleTasks pass.
                if (t.Get<ConstraintType>(Tsk.ConstraintType) == ConstraintType.AsLateAsPossible)
                    m_UniqueIDListALAP.Add(t.Get<int>(Tsk.Uid));

                // Each node copies the task's current values. A missing actual start falls back to
                // Start once progress is above 0, and a missing actual finish falls back to Finish
                // only at 100 percent. A task without its own calendar takes the project
                // calendar's uid. Early and late dates are stored twice so the Original copies
                // survive later passes, and every evaluation flag starts false.
                m_TaskNodeList.Add(new TaskNode
                {
                    Index = i,
                    ID = t.Get<int>(Tsk.Id),
                    UniqueID = t.Get<int>(Tsk.Uid),
                    Name = t.Get<string>(Tsk.Name) == null ? "" : t.Get<string>(Tsk.Name),
                    TaskTypeInternal = t.Get<TaskType>(Tsk.Type),
                    TaskModeInternal = (bool)t.Get<NullableBool>(Tsk.IsManual),
                    DeterministicProgress = t.Get<int>(Tsk.PercentComplete),
                    CalendarUid = t.Get<Calendar>(Tsk.Calendar) == null ? m_OriginalProject.Get<Calendar>(Prj.Calendar).Uid : t.Get<Calendar>(Tsk.Calendar).Uid,
                    IsCriticalOriginal = t.Get<NullableBool>(Tsk.IsCritical).Value,
                    IsCriticalCalculated = t.Get<NullableBool>(Tsk.IsCritical).Value,
                    ActualDurationTotalHours = t.Get<Duration>(Tsk.ActualDuration).TimeSpan.TotalHours,
                    ActualStartDate = t.Get<DateTime>(Tsk.ActualStart) == DateTime.MinValue && t.Get<int>(Tsk.PercentComplete) > 0 ? t.Get<DateTime>(Tsk.Start) : t.Get<DateTime>(Tsk.ActualStart),
                    ActualFinishDate = t.Get<DateTime>(Tsk.ActualFinish) == DateTime.MinValue && t.Get<int>(Tsk.PercentComplete) == 100 ? t.Get<DateTime>(Tsk.Finish) : t.Get<DateTime>(Tsk.ActualFinish),
                    ActualCost = t.Get<decimal>(Tsk.ActualCost),
                    FixedCost = (decimal)t.Get<double>(Tsk.FixedCost),
                    StartDate = t.Get<DateTime>(Tsk.Start),
                    FinishDate = t.Get<DateTime>(Tsk.Finish),
                    Cost = t.Get<decimal>(Tsk.Cost),
                    IsSummary = t.Get<bool>(Tsk.IsSummary),
                    IsMilestone = t.Get<NullableBool>(Tsk.IsMilestone).Value,
                    HasNoDuration = t.Get<Duration>(Tsk.Duration).ToDouble() == 0,
                    IsActive = t.Get<NullableBool>(Tsk.IsActive).Value,
                    IsExternal = t.Get<bool>(Tsk.IsExternalTask),
                    Created = t.Get<DateTime>(Tsk.Created),
                    CV = t.Get<double>(Tsk.CV),
                    IgnoreResourceCalendar = (bool)t.Get<NullableBool>(Tsk.IgnoreResourceCalendar),
                    LevelAssignments = (bool)t.Get<NullableBool>(Tsk.LevelAssignments),
                    LevelingCanSplit = (bool)t.Get<NullableBool>(Tsk.LevelingCanSplit),
                    IsOverallocated = t.Get<NullableBool>(Tsk.IsOverallocated).Value,
                    PercentWorkComplete = t.Get<int>(Tsk.PercentWorkComplete),
                    PhysicalPercentComplete = t.Get<int>(Tsk.PhysicalPercentComplete),
                    Priority = t.Get<int>(Tsk.Priority),
                    IsRecurring = t.Get<NullableBool>(Tsk.IsRecurring).Value,
                    RemainingCost = t.Get<decimal>(Tsk.RemainingCost),
                    Guid = t.Get<string>(Tsk.Guid),
                    Calendar = t.Get<Calendar>(Tsk.Calendar) == null ? "" : t.Get<Calendar>(Tsk.Calendar).Name,
                    IsSubprojectReadOnly = t.Get<NullableBool>(Tsk.IsSubprojectReadOnly).Value,
                    IsRollup = t.Get<NullableBool>(Tsk.IsRollup).Value,
                    EarnedValueMethodInternal = t.Get<EarnedValueMethodType>(Tsk.EarnedValueMethod),
                    Resume = t.Get<DateTime>(Tsk.Resume),
                    FixedCostAccrualInternal = t.Get<CostAccrualType>(Tsk.FixedCostAccrual),
                    DurationType = Utility.ConvertAsposeToTaskTimeUnitType(t.Get<TimeUnitType>(Tsk.DurationFormat)),
                    HasResources = t.Assignments.Count > 0 && t.Assignments[0].Get<Resource>(Asn.Resource) != null ? true : false,
                    Resources = Utility.GetResources(t.Assignments),
                    ResourceUnitsList = Utility.GetResourceUnitsList(t.Assignments),
                    ResourceWorkHoursList = Utility.GetResourceWorkHoursList(t.Assignments),
                    ResourceOvertimeWorkHoursList = Utility.GetResourceOvertimeWorkHoursList(t.Assignments),
                    ResourceCostList = Utility.GetResourceCostList(t.Assignments),
                    ParentID = t.ParentTask == null ? -1 : t.ParentTask.Get<int>(Tsk.Id),
                    ParentUid = t.ParentTask == null ? -1 : t.ParentTask.Get<int>(Tsk.Uid),
                    SuccessorUidList = Utility.GetTaskUidList(CollectionType.Successor, Tasks, t.Successors, false),
                    ActiveSuccessorUidList = Utility.GetTaskUidList(CollectionType.Successor, Tasks, t.Successors, true),
                    SuccessorDisplay = Utility.GetTaskSuccDisplayList(m_Context, m_OriginalProject, t, (TaskLinkCollection)m_OriginalProject.TaskLinks, m_TimeUnitLocalizationDelegate, m_PredecessorLocalizationDelegate, p_ScheduleType, true),
                    SuccessorUidDisplay = Utility.GetTaskSuccDisplayList(m_Context, m_OriginalProject, t, (TaskLinkCollection)m_OriginalProject.TaskLinks, m_TimeUnitLocalizationDelegate, m_PredecessorLocalizationDelegate, p_ScheduleType, false),
                    SuccessorInfoList = Utility.GetSuccessorInfoList(t, (TaskLinkCollection)m_OriginalProject.TaskLinks, false),
                    ActiveSuccessorInfoList = Utility.GetSuccessorInfoList(t, (TaskLinkCollection)m_OriginalProject.TaskLinks, true),
                    PredecessorInfoList = Utility.GetPredecessorInfoList(t, (TaskLinkCollection)m_OriginalProject.TaskLinks, false),
                    ActivePredecessorInfoList = Utility.GetPredecessorInfoList(t, (TaskLinkCollection)m_OriginalProject.TaskLinks, true),
                    PredecessorIDList = Utility.GetTaskIDList(t.Predecessors),
                    PredecessorUidList = Utility.GetTaskUidList(CollectionType.Predecessor, Tasks, t.Predecessors, false),
                    ActivePredecessorUidList = Utility.GetTaskUidList(CollectionType.Predecessor, Tasks, t.Predecessors, true),
                    PredecessorDisplay = Utility.GetTaskPredDisplayList(m_Context, m_OriginalProject, t, (TaskLinkCollection)m_OriginalProject.TaskLinks, m_TimeUnitLocalizationDelegate, m_PredecessorLocalizationDelegate, p_ScheduleType, true),
                    PredecessorUidDisplay = Utility.GetTaskPredDisplayList(m_Context, m_OriginalProject, t, (TaskLinkCollection)m_OriginalProject.TaskLinks, m_TimeUnitLocalizationDelegate, m_PredecessorLocalizationDelegate, p_ScheduleType, false),
                    ChildrenUidList = Utility.GetTaskUidList(CollectionType.Child, Tasks, t.Children, false),
                    ActiveChildrenUidList = Utility.GetTaskUidList(CollectionType.Child, Tasks, t.Children, true),
                    DependencyEvaluated = false,
                    SummaryEvaluted = false,
                    ChildrenEvaluated_Dates = false,
                    ChildrenEvaluated_LateDates = false,
                    ParentDatesInitialized = false,
                    SummaryCriticalEvaluted = false,
                    SummaryEarlyEvaluted = false,
                    PredecessorMoved = false,
                    IsEffortDriven = t.Get<NullableBool>(Tsk.IsEffortDriven).Value,
                    WorkHours = Convert.ToDecimal(t.Get<Duration>(Tsk.Work).TimeSpan.TotalHours),
                    OvertimeWorkHours = Convert.ToDecimal(t.Get<Duration>(Tsk.OvertimeWork).TimeSpan.TotalHours),
                    IsEstimated = t.Get<NullableBool>(Tsk.IsEstimated).Value,
                    ActualIsElapsed = t.Get<Duration>(Tsk.ActualDuration).IsElapsed,
                    ActualIsEstimated = t.Get<Duration>(Tsk.ActualDuration).IsEstimated,
                    PercentComplete = t.Get<int>(Tsk.PercentComplete),
                    OutlineNumber = t.Get<string>(Tsk.OutlineNumber),
                    OutlineLevel = t.Get<int>(Tsk.OutlineLevel),
                    ConstraintTypeInternal = t.Get<ConstraintType>(Tsk.ConstraintType),
                    ConstraintDate = t.Get<DateTime>(Tsk.ConstraintDate),
                    EarlyStart = t.Get<DateTime>(Tsk.EarlyStart),
                    EarlyFinish = t.Get<DateTime>(Tsk.EarlyFinish),
                    LateStart = t.Get<DateTime>(Tsk.LateStart),
                    LateFinish = t.Get<DateTime>(Tsk.LateFinish),
                    EarlyStartOriginal = t.Get<DateTime>(Tsk.EarlyStart),
                    EarlyFinishOriginal = t.Get<DateTime>(Tsk.EarlyFinish),
                    LateStartOriginal = t.Get<DateTime>(Tsk.LateStart),
                    LateFinishOriginal = t.Get<DateTime>(Tsk.LateFinish),
                    SummaryName = t.ParentTask == null ? "" : t.ParentTask.Get<string>(Tsk.Name),
                    ActivityId = t.Get<string>(Tsk.ActivityId),
                    ProjectId = m_OriginalProject.Name
                });
                // Custom field data is copied into node i only when the project has any custom
                // fields at all.
                if (p_AvailableCustomFields.CustomFields.Count > 0)
                    Utility.RetrieveCustomFieldData(i, t, ref m_TaskNodeList, m_OriginalProject, p_ScheduleType, m_Context, p_TimeUnitLocalizationDelegate);

                //time unit overrides for specific project managment systems
                if (p_ScheduleType == ScheduleType.PrimaveraP6 && m_TimeUnitType != TimeUnitType.Hour)
                {
                    // A zero MinutesPerDay is replaced by 480 minutes (eight hours) a day and 2400
                    // (five such days) a week before any Convert call; once set, the values stay
                    // nonzero, so this runs at most once.
                    if (m_OriginalProject.MinutesPerDay == 0)
                    {
                        m_OriginalProject.MinutesPerDay = 480;
                        m_OriginalProject.MinutesPerWeek = 2400;
                    }
                    // For the PrimaveraP6 schedule type with a non-hour engine unit, every
                    // duration, work and slack value is expressed in m_TimeUnitType, for example
                    // 16 hours become 2 days on an eight-hour day, and every unit field is set to
                    // that unit.
                    m_TaskNodeList.GetByIndex(i).DurationOriginalInternal = t.Get<Duration>(Tsk.Duration).Convert(m_TimeUnitType);
                    m_TaskNodeList.GetByIndex(i).DurationTimeUnitType = m_TimeUnitType;
                    m_TaskNodeList.GetByIndex(i).DurationActualInternal = t.Get<Duration>(Tsk.ActualDuration).Convert(m_TimeUnitType);
                    m_TaskNodeList.GetByIndex(i).ActualDurationTimeUnitType = m_TimeUnitType;
                    m_TaskNodeList.GetByIndex(i).ActualWorkInternal = t.Get<Duration>(Tsk.ActualWork).Convert(m_TimeUnitType);
                    m_TaskNodeList.GetByIndex(i).ActualWorkTimeUnitType = m_TimeUnitType;
                    m_TaskNodeList.GetByIndex(i).WorkInternal = t.Get<Duration>(Tsk.Work).Convert(m_TimeUnitType);
                    m_TaskNodeList.GetByIndex(i).WorkTimeUnitType = m_TimeUnitType;
                    m_TaskNodeList.GetByIndex(i).RegularWorkInternal = t.Get<Duration>(Tsk.RegularWork).Convert(m_TimeUnitType);
                    m_TaskNodeList.GetByIndex(i).RegularWorkTimeUnitType = m_TimeUnitType;
                    m_TaskNodeList.GetByIndex(i).RemainingWorkInternal = t.Get<Duration>(Tsk.RemainingWork).Convert(m_TimeUnitType);
                    m_TaskNodeList.GetByIndex(i).RemainingWorkTimeUnitType = m_TimeUnitType;
                    m_TaskNodeList.GetByIndex(i).RemainingDurationInternal = t.Get<Duration>(Tsk.RemainingDuration).Convert(m_TimeUnitType);
                    m_TaskNodeList.GetByIndex(i).RemainingDurationTimeUnitType = m_TimeUnitType;
                    // Slack is stored as a TimeSpan, so it is turned into a Duration of the
                    // requested unit using the original project's day and week lengths.
                    m_TaskNodeList.GetByIndex(i).FreeSlackDurationInternal = m_OriginalProject.GetDuration(t.Get<TimeSpan>(Tsk.FreeSlackTimeSpan), m_TimeUnitType);
                    m_TaskNodeList.GetByIndex(i).FreeSlackDurationTimeUnitType = m_TimeUnitType;
                    m_TaskNodeList.GetByIndex(i).TotalSlackDurationInternal = m_OriginalProject.GetDuration(t.Get<TimeSpan>(Tsk.TotalSlackTimeSpan), m_TimeUnitType);
                    m_TaskNodeList.GetByIndex(i).TotalSlackDurationTimeUnitType = m_TimeUnitType;
                }
                else
                {
                    // Otherwise the duration is kept as stored, and its unit is the task's
                    // DurationFormat, or the project format when that is Null.
                    m_TaskNodeList.GetByIndex(i).DurationOriginalInternal = t.Get<Duration>(Tsk.Duration);
                    m_TaskNodeList.GetByIndex(i).DurationTimeUnitType = (t.Get<TimeUnitType>(Tsk.DurationFormat) == TimeUnitType.Null) ? m_ProjectDurationFormat : t.Get<TimeUnitType>(Tsk.DurationFormat);

                    // When the actual duration's unit differs from the chosen unit, the actual,
                    // work, remaining and slack values are converted to the duration's own
                    // TimeUnit and their unit fields set to the chosen unit. When the units match,
                    // each value is copied with the unit it already has.
                    if (m_TaskNodeList.GetByIndex(i).DurationTimeUnitType != t.Get<Duration>(Tsk.ActualDuration).TimeUnit)
                    {
                        m_TaskNodeList.GetByIndex(i).DurationActualInternal = t.Get<Duration>(Tsk.ActualDuration).Convert(t.Get<Duration>(Tsk.Duration).TimeUnit);
                        m_TaskNodeList.GetByIndex(i).ActualDurationTimeUnitType = m_TaskNodeList.GetByIndex(i).DurationTimeUnitType;
                        m_TaskNodeList.GetByIndex(i).ActualWorkInternal = t.Get<Duration>(Tsk.ActualWork).Convert(t.Get<Duration>(Tsk.Duration).TimeUnit);
                        m_TaskNodeList.GetByIndex(i).ActualWorkTimeUnitType = m_TaskNodeList.GetByIndex(i).DurationTimeUnitType;
                        m_TaskNodeList.GetByIndex(i).WorkInternal = t.Get<Duration>(Tsk.Work).Convert(t.Get<Duration>(Tsk.Duration).TimeUnit);
                        m_TaskNodeList.GetByIndex(i).WorkTimeUnitType = m_TaskNodeList.GetByIndex(i).DurationTimeUnitType;
                        m_TaskNodeList.GetByIndex(i).RegularWorkInternal = t.Get<Duration>(Tsk.RegularWork).Convert(t.Get<Duration>(Tsk.Duration).TimeUnit);
                        m_TaskNodeList.GetByIndex(i).RegularWorkTimeUnitType = m_TaskNodeList.GetByIndex(i).DurationTimeUnitType;
                        m_TaskNodeList.GetByIndex(i).RemainingWorkInternal = t.Get<Duration>(Tsk.RemainingWork).Convert(t.Get<Duration>(Tsk.Duration).TimeUnit);
                        m_TaskNodeList.GetByIndex(i).RemainingWorkTimeUnitType = m_TaskNodeList.GetByIndex(i).DurationTimeUnitType;
                        m_TaskNodeList.GetByIndex(i).RemainingDurationInternal = t.Get<Duration>(Tsk.RemainingDuration).Convert(t.Get<Duration>(Tsk.Duration).TimeUnit);
                        m_TaskNodeList.GetByIndex(i).RemainingDurationTimeUnitType = m_TaskNodeList.GetByIndex(i).DurationTimeUnitType;
                        m_TaskNodeList.GetByIndex(i).FreeSlackDurationInternal = m_OriginalProject.GetDuration(t.Get<TimeSpan>(Tsk.FreeSlackTimeSpan), m_TaskNodeList.GetByIndex(i).DurationTimeUnitType);
                        m_TaskNodeList.GetByIndex(i).FreeSlackDurationTimeUnitType = m_TaskNodeList.GetByIndex(i).DurationTimeUnitType;
                        m_TaskNodeList.GetByIndex(i).TotalSlackDurationInternal = m_OriginalProject.GetDuration(t.Get<TimeSpan>(Tsk.TotalSlackTimeSpan), m_TaskNodeList.GetByIndex(i).DurationTimeUnitType);
                        m_TaskNodeList.GetByIndex(i).TotalSlackDurationTimeUnitType = m_TaskNodeList.GetByIndex(i).DurationTimeUnitType;

                    }
                    else
                    {
                        m_TaskNodeList.GetByIndex(i).DurationActualInternal = t.Get<Duration>(Tsk.ActualDuration);
                        m_TaskNodeList.GetByIndex(i).ActualDurationTimeUnitType = t.Get<Duration>(Tsk.ActualDuration).TimeUnit;
                        m_TaskNodeList.GetByIndex(i).ActualWorkInternal = t.Get<Duration>(Tsk.ActualWork);
                        m_TaskNodeList.GetByIndex(i).ActualWorkTimeUnitType = t.Get<Duration>(Tsk.ActualWork).TimeUnit;
                        m_TaskNodeList.GetByIndex(i).WorkInternal = t.Get<Duration>(Tsk.Work);
                        m_TaskNodeList.GetByIndex(i).WorkTimeUnitType = t.Get<Duration>(Tsk.Work).TimeUnit;
                        m_TaskNodeList.GetByIndex(i).RegularWorkInternal = t.Get<Duration>(Tsk.RegularWork);
                        m_TaskNodeList.GetByIndex(i).RegularWorkTimeUnitType = t.Get<Duration>(Tsk.RegularWork).TimeUnit;
                        m_TaskNodeList.GetByIndex(i).RemainingWorkInternal = t.Get<Duration>(Tsk.RemainingWork);
                        m_TaskNodeList.GetByIndex(i).RemainingWorkTimeUnitType = t.Get<Duration>(Tsk.RemainingWork).TimeUnit;
                        m_TaskNodeList.GetByIndex(i).RemainingDurationInternal = t.Get<Duration>(Tsk.RemainingDuration);
                        m_TaskNodeList.GetByIndex(i).RemainingDurationTimeUnitType = t.Get<Duration>(Tsk.RemainingDuration).TimeUnit;
                        // In both branches slack is expressed in the node's duration unit, never
                        // in the unit of the work values.
                        m_TaskNodeList.GetByIndex(i).FreeSlackDurationInternal = m_OriginalProject.GetDuration(t.Get<TimeSpan>(Tsk.FreeSlackTimeSpan), m_TaskNodeList.GetByIndex(i).DurationTimeUnitType);
                        m_TaskNodeList.GetByIndex(i).FreeSlackDurationTimeUnitType = m_TaskNodeList.GetByIndex(i).DurationTimeUnitType;
                        m_TaskNodeList.GetByIndex(i).TotalSlackDurationInternal = m_OriginalProject.GetDuration(t.Get<TimeSpan>(Tsk.TotalSlackTimeSpan), m_TaskNodeList.GetByIndex(i).DurationTimeUnitType);
                        m_TaskNodeList.GetByIndex(i).TotalSlackDurationTimeUnitType = m_TaskNodeList.GetByIndex(i).DurationTimeUnitType;
                    }

                }

                // The unit strings are built after the branches above so that they reflect
                // whichever unit each value ended up in; the localization delegate and schedule
                // type choose the text.
                m_TaskNodeList.GetByIndex(i).ActualDurationUnit = Utility.ConvertTimeUnitTypeToString(m_Context, p_OriginalProject, m_TaskNodeList.GetByIndex(i).ActualDurationTimeUnitType, m_TimeUnitLocalizationDelegate, p_ScheduleType);
                m_TaskNodeList.GetByIndex(i).DurationUnit = Utility.ConvertTimeUnitTypeToString(m_Context, p_OriginalProject, m_TaskNodeList.GetByIndex(i).DurationTimeUnitType, m_TimeUnitLocalizationDelegate, p_ScheduleType);
                m_TaskNodeList.GetByIndex(i).ActualWorkUnit = Utility.ConvertTimeUnitTypeToString(m_Context, p_OriginalProject, m_TaskNodeList.GetByIndex(i).ActualWorkTimeUnitType, m_TimeUnitLocalizationDelegate, p_ScheduleType);
                m_TaskNodeList.GetByIndex(i).RegularWorkUnit = Utility.ConvertTimeUnitTypeToString(m_Context, p_OriginalProject, m_TaskNodeList.GetByIndex(i).RegularWorkTimeUnitType, m_TimeUnitLocalizationDelegate, p_ScheduleType);
                m_TaskNodeList.GetByIndex(i).RemainingDurationUnit = Utility.ConvertTimeUnitTypeToString(m_Context, p_OriginalProject, m_TaskNodeList.GetByIndex(i).RemainingDurationTimeUnitType, m_TimeUnitLocalizationDelegate, p_ScheduleType);
                m_TaskNodeList.GetByIndex(i).RemainingWorkUnit = Utility.ConvertTimeUnitTypeToString(m_Context, p_OriginalProject, m_TaskNodeList.GetByIndex(i).RemainingWorkTimeUnitType, m_TimeUnitLocalizationDelegate, p_ScheduleType);
                m_TaskNodeList.GetByIndex(i).WorkUnit = Utility.ConvertTimeUnitTypeToString(m_Context, p_OriginalProject, m_TaskNodeList.GetByIndex(i).WorkTimeUnitType, m_TimeUnitLocalizationDelegate, p_ScheduleType);
                m_TaskNodeList.GetByIndex(i).FreeSlackDurationUnit = Utility.ConvertTimeUnitTypeToString(m_Context, p_OriginalProject, m_TaskNodeList.GetByIndex(i).FreeSlackDurationTimeUnitType, m_TimeUnitLocalizationDelegate, p_ScheduleType);
                m_TaskNodeList.GetByIndex(i).TotalSlackDurationUnit = Utility.ConvertTimeUnitTypeToString(m_Context, p_OriginalProject, m_TaskNodeList.GetByIndex(i).TotalSlackDurationTimeUnitType, m_TimeUnitLocalizationDelegate, p_ScheduleType);
                // These Original and Deterministic copies form the baseline that CalculateSchedule
                // restores start, finish, duration and cost from before each iteration.
                // SimulatedDuration starts as the node's Duration, and that is what a leaf outputs
                // when no Duration input column is given.
                m_TaskNodeList.GetByIndex(i).CostOriginal = m_TaskNodeList.GetByIndex(i).Cost;
                m_TaskNodeList.GetByIndex(i).FinishDateOriginal = m_TaskNodeList.GetByIndex(i).FinishDate;
                m_TaskNodeList.GetByIndex(i).DeterministicFinishDate = m_TaskNodeList.GetByIndex(i).FinishDate;
                m_TaskNodeList.GetByIndex(i).StartDateOriginal = m_TaskNodeList.GetByIndex(i).StartDate;
                m_TaskNodeList.GetByIndex(i).DeterministicStartDate = m_TaskNodeList.GetByIndex(i).StartDate;
                m_TaskNodeList.GetByIndex(i).DurationInternal = m_TaskNodeList.GetByIndex(i).DurationOriginalInternal;
                m_TaskNodeList.GetByIndex(i).DeterministicDurationInternal = m_TaskNodeList.GetByIndex(i).DurationOriginalInternal;
                m_TaskNodeList.GetByIndex(i).SimulatedDuration = m_TaskNodeList.GetByIndex(i).Duration;

                i++;

                // Update progress on detailed status window
                if (i % processSize == 0)
                {
                    // Cancellation is only polled at these progress points, so a cancelled build
                    // still finishes the current block of processSize tasks; returning here skips
                    // everything after the loop, CalculationPrepWork included.
                    p_CurrentCountDelegate?.Invoke(i);
                    if (p_GetCanceledDelegate != null && p_GetCanceledDelegate())
                    {
                        //get out fast, let RiskEngine deal with cancellation
                        return;
                    }
                }
            }

            // Runs after the loop because it is given the complete unique id list and node list.
            SetupUtility.MoveSummaryPredecessors(m_OriginalProject, m_UniqueIDList, m_TaskNodeList, 0, null);

            p_TextDelegate?.Invoke("Preparing_Cost_Calculation");

            // The stage bar has five steps, counted 0 to 5 below; the critical path call near the
            // end resets the maximum to 6 and counts its own steps before the final 5 is sent.
            p_MaxCountDelegate?.Invoke(5);

            // Update progress on detailed status window
            p_CurrentCountDelegate?.Invoke(0);

            // The queue is created here, once, and reused by every iteration's cost calculation.
            myQueue = new QueueController(m_QueueSize);

            // Update progress on detailed status window
            p_CurrentCountDelegate?.Invoke(1);

            if (p_GetCanceledDelegate != null && p_GetCanceledDelegate())
            {
                //get out now, let RiskEngine deal with cancellation
                return;
            }

            // Must come before the scheduling below, which works on m_CalcProject; p_IsNewModel
            // decides whether the original file or a reconstituted one is loaded.
            CalculationPrepWork(p_IsNewModel, p_OriginalFileLocation);

            // Update p_CurrentCountDelegate on detailed status window
            p_CurrentCountDelegate?.Invoke(2);

            if (p_GetCanceledDelegate != null && p_GetCanceledDelegate())
            {
                //get out now, let RiskEngine deal with cancellation
                return;
            }

            // CREATE p_MaxTreeDate (which is the maximum possible finish date for the project, ASLAP tasks set to this)
            DateTime EarliestStartDate = CalculationUtility.GetEarliestTaskStartDate(m_TaskNodeList);
            // Manual mode keeps Aspose.Tasks from recalculating the calculation project while the
            // tree navigation works on it, anchored at the earliest node start.
            m_CalcProject.CalculationMode = Aspose.Tasks.CalculationMode.Manual;
            CalculationUtility.NavigateTaskTree(m_CalcProject, m_UniqueIDList, m_TaskNodeList, m_SettingsDelegate(SettingsAttribute.UsePercentComplete), EarliestStartDate, null);

            // Update p_CurrentCountDelegate on detailed status window
            p_CurrentCountDelegate?.Invoke(3);

            if (p_GetCanceledDelegate != null && p_GetCanceledDelegate())
            {
                //get out now, let RiskEngine deal with cancellation
                return;
            }

            // CREATE x-AXIS scale of possible values (from minimum/earliest/soonest the project could start to the maximum/latest date it could finish)
            DateTime MaxTreeDate = m_TaskNodeList.Max(x => x.IsSummary ? DateTime.MinValue : x.FinishDate);
            CalculationUtility.ProcessAsLateAsPossibleTasks(m_CalcProject, m_UniqueIDListALAP, m_TaskNodeList, m_SettingsDelegate(SettingsAttribute.UsePercentComplete), MaxTreeDate, EarliestStartDate);

            // Summary dates are rolled up after the as-late-as-possible pass has placed those
            // tasks and before the critical path pass.
            CalculationUtility.ProjectSummary_Dates projectSummary = CalculationUtility.FinalSummaryProcess_Dates(m_CalcProject, m_ProjectDurationFormat, m_UniqueIDList, m_TaskNodeList);

            // Update p_CurrentCountDelegate on detailed status window
            p_CurrentCountDelegate?.Invoke(4);

            if (p_GetCanceledDelegate != null && p_GetCanceledDelegate())
            {
                //get out now, let RiskEngine deal with cancellation
                return;
            }

            // The baseline critical path uses the leaf maximum and earliest start found above,
            // passes true for p_SetOriginal, and reports through the constructor's own progress
            // and cancel delegates.
            CalculateTaskCriticalPath(m_CalcProject, MaxTreeDate, EarliestStartDate, m_UniqueIDList, m_TaskNodeList,  
                                                    true, m_SettingsDelegate(SettingsAttribute.UsePercentComplete), m_ScheduleFromStart,
                                                    p_MaxCountDelegate, p_CurrentCountDelegate, p_TextDelegate, p_GetCanceledDelegate);

            // Update p_CurrentCountDelegate on detailed status window
            p_CurrentCountDelegate?.Invoke(5);

            if (p_GetCanceledDelegate != null && p_GetCanceledDelegate())
            {
            }
        }

        /// <summary>
        /// Loads a second copy of the schedule, strips its assignments, links and tasks, and leaves
        /// one auto-scheduled placeholder task, producing the m_CalcProject that every scheduling
        /// and critical path utility receives. The flag turns repeat calls into no-ops.
        /// </summary>
        internal void CalculationPrepWork(bool p_IsNewModel, string p_OriginalFileLocation)
        {
            if (m_PrepWorkCompletedYN)
                return;

            string strDestFilePath;

            if (p_IsNewModel)
            {
                strDestFilePath = p_OriginalFileLocation;
            }
            else
            {
                // For an existing model the delegate rebuilds the file from the workbook, keyed by
                // m_UniqueKey, and the returned path is the one loaded.
                strDestFilePath = m_ReconstituteScheduleFileDelegate(m_Workbook, m_UniqueKey);
            }


            // CREATE A SPECIAL COPY OF THE PROJECT
            // create a preloaded, empty copy of the project from the ms project file
            m_CalcProject = new Project(strDestFilePath, new LoadOptions { PrimaveraReadOptions = new PrimaveraReadOptions { PreserveUids = true } });
            // Primavera reads keep their unique ids. Calculation stays Automatic while the
            // contents are removed and is switched to Manual only after all of them are gone.
            m_CalcProject.CalculationMode = Aspose.Tasks.CalculationMode.Automatic;

            // remove assignments
            m_CalcProject.RemoveInvalidResourceAssignments();
            // The count is taken first and index 0 removed that many times, because the collection
            // shrinks after each removal; 3 assignments mean three RemoveAt(0) calls.
            int numresourceAssignments = m_CalcProject.ResourceAssignments.Count;
            for (int i = 0; i < numresourceAssignments; i++)
            {
                m_CalcProject.ResourceAssignments.RemoveAt(0);
            }

            // remove links to and from tasks
            var listtasklinks = m_CalcProject.TaskLinks.ToList();
            // The links were copied into a separate list first, because removing from the live
            // TaskLinks collection while enumerating it would change it during enumeration.
            foreach (TaskLink item in listtasklinks)
            {
                m_CalcProject.TaskLinks.Remove(item);
            }

            // remove tasks
            var listtasks = new List<Task>(m_CalcProject.RootTask.SelectAllChildTasks());
            // Every descendant of the root is captured into its own list before any Delete call,
            // so the deletions cannot disturb the sequence being walked.
            var numTasks = listtasks.Count;
            for (var i = 0; i < numTasks; i++)
            {
                listtasks[i].Delete();
            }

            // With the project now in Manual mode, the placeholder below is only calculated by the
            // explicit Recalculate call.
            m_CalcProject.CalculationMode = Aspose.Tasks.CalculationMode.Manual;

            // add a dummy calc task
            m_CalcTask = m_CalcProject.RootTask.Children.Add("InitialTask");
            // The placeholder is auto-scheduled, starts at a fixed time and lasts one day in the
            // calculation project's duration terms.
            m_CalcTask.Set<NullableBool>(Tsk.IsManual, false);
            m_CalcTask.Set(Tsk.Start, new DateTime(2020, 03, 31, 08, 00, 00));
            m_CalcTask.Set(Tsk.Duration, m_CalcProject.GetDuration(1, Aspose.Tasks.TimeUnitType.Day));
            m_CalcProject.Recalculate();



            // Only reached after a full load and strip, so a failed load leaves the flag false and
            // a later call tries again.
            m_PrepWorkCompletedYN = true;
        }

        /// <summary>
        /// Runs one iteration: restores each node's baseline, applies row i of p_InputTaskData to
        /// node i, reschedules, optionally costs the tasks, rolls up summaries and node 0,
        /// optionally recomputes the critical path, then writes one output row per node. Columns
        /// are located through each ColumnAttribute's source index, and p_InputTaskData needs a row
        /// for every node. Resource inputs are not read. An exception is logged, marks the
        /// iteration invalid and is rethrown.
        /// </summary>
        public void CalculateSchedule(QuickScreenUpdateDelegate p_QuickScreenUpdateDelegate, ColumnAttribute[] p_TaskColumnListInputs, in double[,] p_InputTaskData, ColumnAttribute[] p_ResourceColumnListInputs, in double[,] p_InputResourceData, ColumnAttribute[] p_TaskColumnListOutputs, out double[,] p_OutputTaskData, ColumnAttribute[] p_ResourceColumnListOutputs, out double[,] p_OutputResourceData, out bool p_InvalidIteration, out string p_ErrorMessage)
        {
            BetterTimer ATimer = new BetterTimer();

            p_ErrorMessage = "";
            p_InvalidIteration = false;

            try
            {

                // The timer calls the screen update delegate at an interval of 100 while the
                // iteration runs, and the finally block stops it whether the iteration succeeds or
                // throws.
                ATimer.Elapsed += new EventHandler<BtElapsedEventArgs>(ATimer_Elapsed);
                ATimer.QuickScreenUpdateDelegate = p_QuickScreenUpdateDelegate;
                ATimer.Interval = 100;
                ATimer.Enabled = true;

                // Automatic mode holds while inputs are applied; the scheduling step switches back
                // to Manual before the tree walk.
                m_CalcProject.CalculationMode = Aspose.Tasks.CalculationMode.Automatic;
                var i = 0;
                var columnIndex = 0;

                i = 0;
                columnIndex = 0;

                foreach (var t in m_TaskNodeList)
                {
                    // The constructor's baseline is restored first, so no iteration inherits
                    // dates, duration or cost from the previous one.
                    t.StartDate = t.StartDateOriginal;
                    t.FinishDate = t.FinishDateOriginal;
                    t.DurationInternal = t.DurationOriginalInternal;
                    t.SimulatedCost = t.CostOriginal;

                    columnIndex = 0;
                    foreach (var col in p_TaskColumnListInputs)
                    {


                        //Start & End Dates are calculated, but in process a duration calculated
                        if (t.IsSummary == false)
                        {
                            // Only leaf nodes take Duration and Cost inputs; summary nodes keep
                            // their restored values here.
                            switch (col.ColumnName)
                            {
                                case ColumnNames.Duration:
                                    // A sampled duration is read in the node's own unit: 3.5 with
                                    // a Day unit becomes a 3.5-day Duration of the calculation
                                    // project, whose total hours follow that project's day length,
                                    // for example 28 on an eight-hour day.
                                    t.SimulatedDuration = Convert.ToDouble(p_InputTaskData.GetValue(i, col.InputSourceIndex));
                                    t.DurationInternal = m_CalcProject.GetDuration(t.SimulatedDuration, t.DurationTimeUnitType);
                                    t.SimulatedDurationTotalHours = t.DurationInternal.TimeSpan.TotalHours;
                                    break;
                                case ColumnNames.Cost:
                                    t.SimulatedCost = Convert.ToDecimal(p_InputTaskData.GetValue(i, col.InputSourceIndex));
                                    break;
                            }
                        }


                        switch (col.ColumnName)
                        {
                            case ColumnNames.TaskDelay:
                                // Delay and additional cost apply to every node, summaries
                                // included, and any value not above zero becomes 0, so -2 becomes
                                // 0 while 1.5 stays 1.5.
                                t.SimulatedDelay = (Convert.ToDouble(p_InputTaskData.GetValue(i, col.InputSourceIndex)) > 0 ? Convert.ToDouble(p_InputTaskData.GetValue(i, col.InputSourceIndex)) : 0);
                                break;
                            case ColumnNames.TaskAdditionalCost:
                                t.SimulatedAdditionalCost = (Convert.ToDecimal(p_InputTaskData.GetValue(i, col.InputSourceIndex)) > 0m ? Convert.ToDecimal(p_InputTaskData.GetValue(i, col.InputSourceIndex)) : 0);
                                break;
                        }


                        columnIndex++;
                    }

                    // All evaluation flags are cleared so the tree walk, as-late-as-possible pass,
                    // summary and critical path steps treat every node as not yet processed in
                    // this iteration.
                    t.DependencyEvaluated = false;
                    t.SummaryEvaluted = false;
                    t.PredecessorMoved = false;
                    t.SummaryCriticalEvaluted = false;
                    t.ParentDatesInitialized = false;
                    t.ChildrenEvaluated_Dates = false;
                    t.ChildrenEvaluated_LateDates = false;
                    t.CriticalPredEvaluated = false;
                    t.CriticalSuccEvaluated = false;
                    t.ALAPSuccEvaluated = false;
                    t.AsLateAsPossibleEvaluated = false;
                    i++;
                }

                if (p_InvalidIteration == false)
                {
                    m_CalcProject.CalculationMode = Aspose.Tasks.CalculationMode.Manual;
                    DateTime EarliestStartDate = CalculationUtility.GetEarliestTaskStartDate(m_TaskNodeList);
                    // Scheduling reruns from the earliest start with the new durations. The latest
                    // finish of this iteration, not the constructor's leaf-only maximum, then
                    // becomes the date handed to the as-late-as-possible pass.
                    CalculationUtility.NavigateTaskTree(m_CalcProject, m_UniqueIDList, m_TaskNodeList,
                                                        m_SettingsDelegate(SettingsAttribute.UsePercentComplete), EarliestStartDate, null);

                    DateTime MaxTreeDate = CalculationUtility.GetLatestTaskFinishDate(m_TaskNodeList);

                    CalculationUtility.ProcessAsLateAsPossibleTasks(m_CalcProject, m_UniqueIDListALAP, m_TaskNodeList,
                                                               m_SettingsDelegate(SettingsAttribute.UsePercentComplete), MaxTreeDate, EarliestStartDate);

                }

                if (p_InvalidIteration == false)
                {
                    //Only use if needed for calcs
                    if (m_SettingsDelegate(SettingsAttribute.CalculateTaskCost))
                        p_InvalidIteration = CalculationUtility.CalculateAllTaskCosts(m_TaskNodeList, myQueue, m_Context, m_DebugLogDelegate);
                }

                if (p_InvalidIteration == false)
                {
                    // calc earliest and latest summary tasks dates
                    CalculationUtility.ProjectSummary_Dates projectSummary = CalculationUtility.FinalSummaryProcess_Dates(m_CalcProject, m_ProjectDurationFormat, m_UniqueIDList,
                                                                                                                         m_TaskNodeList);
                    DateTime finalProjectEF = projectSummary.MaxFinishDate;
                    DateTime finalProjectSS = projectSummary.MinStartDate;

                    // With the summary task shown, node 0 takes the rolled-up project values: the
                    // smallest start (or its original start when that is MinValue), the largest
                    // finish and the project-level cost. It is always marked critical with index
                    // 1.
                    if (m_ShowProjectSummaryTask)
                    {
                        m_TaskNodeList.GetByIndex(0).StartDate = (finalProjectSS != DateTime.MinValue ? finalProjectSS : m_TaskNodeList.GetByIndex(0).StartDateOriginal);
                        m_TaskNodeList.GetByIndex(0).FinishDate = finalProjectEF;
                        m_TaskNodeList.GetByIndex(0).SimulatedCost = CalculationUtility.FinalProjectLevelCost(m_UniqueIDList, m_TaskNodeList);

                        m_TaskNodeList.GetByIndex(0).IsCriticalCalculated = true;
                        m_TaskNodeList.GetByIndex(0).CriticalIndex = 1;
                        // Its duration is the working hours between those dates on node 0's
                        // calendar, converted to its own unit or the project format when Null; for
                        // example 24 working hours on an eight-hour-day calendar become 3 days.
                        m_TaskNodeList.GetByIndex(0).DurationInternal = m_CalcProject.GetDuration(m_CalcProject.Calendars.GetByUid(m_TaskNodeList.GetByIndex(0).CalendarUid).GetWorkingHours(m_TaskNodeList.GetByIndex(0).StartDate, m_TaskNodeList.GetByIndex(0).FinishDate).WorkingHours.TotalHours, TimeUnitType.Hour);
                        m_TaskNodeList.GetByIndex(0).DurationInternal = m_TaskNodeList.GetByIndex(0).DurationInternal.Convert(m_TaskNodeList.GetByIndex(0).DurationTimeUnitType == TimeUnitType.Null ? m_ProjectDurationFormat : m_TaskNodeList.GetByIndex(0).DurationTimeUnitType);
                    }

                    if (m_SettingsDelegate(SettingsAttribute.CalculateCriticalPath))
                    {
                        // The critical path uses this iteration's project finish and the project
                        // start: node 0 when it is the project summary task, otherwise the earliest
                        // task start. Every index, progress and cancel delegate is null, so the pass
                        // always runs to the end.
                        CalculateTaskCriticalPath(m_CalcProject, finalProjectEF, m_ShowProjectSummaryTask ? m_TaskNodeList.GetByIndex(0).StartDate : CalculationUtility.GetEarliestTaskStartDate(m_TaskNodeList),
                                                       m_UniqueIDList, m_TaskNodeList, false, m_SettingsDelegate(SettingsAttribute.UsePercentComplete), m_ScheduleFromStart,
                                                       null, null, null, null);
                    }

                    // calc earliest and latest summary tasks dates
                    CalculationUtility.ProjectSummary_LateDates projectSummaryLateDates = CalculationUtility.FinalSummaryProcess_LateDates(m_UniqueIDList, m_TaskNodeList);
                    // Late dates are rolled up whether or not the critical path ran, and node 0
                    // takes the smallest late start and largest late finish only when the summary
                    // task is shown.
                    if (m_ShowProjectSummaryTask)
                    { 
                        m_TaskNodeList.GetByIndex(0).LateFinish = projectSummaryLateDates.MaxLateFinish;
                        m_TaskNodeList.GetByIndex(0).LateStart = projectSummaryLateDates.MinLateStart;
                    }

                    // package up results
                    i = 0;
                    // One row per task in Tasks, which matches node order, and one column per
                    // output attribute, with positions taken from OutputSourceIndex.
                    p_OutputTaskData = new double[Tasks.Count, p_TaskColumnListOutputs.Count()];

                    foreach (var t in m_TaskNodeList)
                    {
                        foreach (var col in p_TaskColumnListOutputs)
                        {
                            switch (col.ColumnName)
                            {
                                // These columns are never written, so they keep the array's
                                // default of 0.
                                case ColumnNames.DurationOriginal:
                                case ColumnNames.StartDateOriginal:
                                case ColumnNames.FinishDateOriginal:
                                case ColumnNames.Predecessors:
                                case ColumnNames.ResourceNames:
                                case ColumnNames.TaskDelay:
                                case ColumnNames.TaskAdditionalCost:

                                    break;

                                case ColumnNames.Duration:
                                    // A summary node outputs its computed Duration, while a leaf
                                    // outputs the sampled SimulatedDuration in its own unit.
                                    if (t.IsSummary)
                                    {
                                        p_OutputTaskData.SetValue(t.Duration, i, col.OutputSourceIndex);
                                    }
                                    else
                                    {
                                        p_OutputTaskData.SetValue(t.SimulatedDuration, i, col.OutputSourceIndex);
                                    }
                                    break;
                                case ColumnNames.StartDate:
                                    // Dates are written as OLE Automation serial numbers: whole
                                    // days from that epoch plus the time of day as a fraction, so
                                    // noon adds 0.5.
                                    p_OutputTaskData.SetValue(t.StartDate.ToOADate(), i, col.OutputSourceIndex);
                                    break;
                                case ColumnNames.FinishDate:
                                    p_OutputTaskData.SetValue(t.FinishDate.ToOADate(), i, col.OutputSourceIndex);
                                    break;
                                case ColumnNames.Cost:
                                    p_OutputTaskData.SetValue(Convert.ToDouble(t.SimulatedCost), i, col.OutputSourceIndex);
                                    break;
                                case ColumnNames.CriticalIndex:
                                    p_OutputTaskData.SetValue(Convert.ToDouble(t.CriticalIndex), i, col.OutputSourceIndex);
                                    break;
                                case ColumnNames.CriticalPath:
                                    // The calculated critical flag is written as 1 or 0.
                                    p_OutputTaskData.SetValue(Convert.ToInt32(t.IsCriticalCalculated), i, col.OutputSourceIndex);
                                    break;
                                case ColumnNames.EarlyFinish:
                                    p_OutputTaskData.SetValue(t.EarlyFinish.ToOADate(), i, col.OutputSourceIndex);
                                    break;
                                case ColumnNames.EarlyStart:
                                    p_OutputTaskData.SetValue(t.EarlyStart.ToOADate(), i, col.OutputSourceIndex);
                                    break;
                                case ColumnNames.LateFinish:
                                    p_OutputTaskData.SetValue(t.LateFinish.ToOADate(), i, col.OutputSourceIndex);
                                    break;
                                case ColumnNames.LateStart:
                                    p_OutputTaskData.SetValue(t.LateStart.ToOADate(), i, col.OutputSourceIndex);
                                    break;
                            }
                        }
                        i++;
                    }

                    i = 0;
                    // Resource output is a single row with one column per attribute; nothing is
                    // written into it, so it holds zeros.
                    p_OutputResourceData = new double[1, p_ResourceColumnListOutputs.Count()];
                }
                else
                {
                    // Reached when the cost calculation marks the iteration invalid.
                    p_OutputTaskData = null;
                    p_OutputResourceData = null;
                }
            }
            catch (Exception ex)
            {
                // The error is logged with this method's name and the flag is set before the
                // exception is rethrown; the finally block still stops the timer.
                string message = string.Format("SRA - {0} failed due to error: {1}", MethodBase.GetCurrentMethod().Name, ex.Message);
                m_DebugLogDelegate.Invoke(m_Context, message);
                p_InvalidIteration = true;

                throw;
            }
            finally
            {
                ATimer.Stop();

            }
        }

        /// <summary>
        /// Returns the node list itself, the same object given to the caller at construction,
        /// holding the values of the latest iteration.
        /// </summary>
        public ITasks GetCalculationResults()
        {
            return m_TaskNodeList;
        }

        /// <summary>
        /// The interface member forwards every argument unchanged to the public method.
        /// </summary>
        void ICalculationEngine.CalculateSchedule(QuickScreenUpdateDelegate p_QuickScreenUpdateDelegate, ColumnAttribute[] p_TaskColumnListInputs, in double[,] p_InputTaskData, ColumnAttribute[] p_ResourceColumnListInputs, in double[,] p_InputResourceData, ColumnAttribute[] p_TaskColumnListOutputs, out double[,] p_OutputTaskData, ColumnAttribute[] p_ResourceColumnListOutputs, out double[,] p_OutputResourceData, out bool p_InvalidIteration, out string p_ErrorMessage) =>
            CalculateSchedule(p_QuickScreenUpdateDelegate, p_TaskColumnListInputs, in p_InputTaskData, p_ResourceColumnListInputs, in p_InputResourceData, p_TaskColumnListOutputs, out p_OutputTaskData, p_ResourceColumnListOutputs, out p_OutputResourceData, out p_InvalidIteration, out p_ErrorMessage);

        /// <summary>
        /// Invokes the screen update delegate carried in the event arguments, which the timer took
        /// from its QuickScreenUpdateDelegate property.
        /// </summary>
        private void ATimer_Elapsed(Object sender, BtElapsedEventArgs e)
        {
            e.QuickScreenUpdateDelegate();
        }

        /// <summary>
        /// Runs the critical path steps in a fixed order: forward pass, backward pass, summary
        /// early dates, total float, task criticality, then summary criticality. Each step works on
        /// the node list as the one before left it. Progress counts 1 to 6, and a cancellation seen
        /// between steps returns with the rest unrun. The constructor passes true for p_SetOriginal
        /// along with its delegates, while iterations pass false and null delegates.
        /// </summary>
        private void CalculateTaskCriticalPath(Project p_Project, DateTime p_ProjectFinishDate, DateTime p_ProjectStartDate,
                                                       List<int> p_UniqueIDList, TaskNodeList p_TaskNodeList, bool p_SetOriginal,
                                                       bool p_UsePercentComplete, bool p_ScheduleFromStart, 
                                                       UpdateProgressCountDelegate p_MaxCountDelegate, UpdateProgressCountDelegate p_CurrentCountDelegate, 
                                                       UpdateProgressTextDelegate p_TextDelegate, GetProgressCancelledDelegate p_GetCanceledDelegate)
        {
            // Update Text on Detailed status window
            p_TextDelegate?.Invoke("Calculating_Critical_Path");

            // Update Max count on Detailed status window
            p_MaxCountDelegate?.Invoke(6);

            // Update Count on Detailed status window
            p_CurrentCountDelegate?.Invoke(1);

            // The forward pass is anchored at p_ProjectStartDate, and the backward pass below at
            // p_ProjectFinishDate.
            CalculationUtility.CriticalPath_ForwardPass(p_Project, p_UniqueIDList, ref p_TaskNodeList, p_ProjectStartDate, p_UsePercentComplete);

            // Update Count on Detailed status window
            p_CurrentCountDelegate?.Invoke(2);

            if (p_GetCanceledDelegate != null && p_GetCanceledDelegate())
                return;

            CalculationUtility.BackwardPass(p_Project, p_UniqueIDList, p_ProjectFinishDate, p_TaskNodeList, p_UsePercentComplete);

            // Update Count on Detailed status window
            p_CurrentCountDelegate?.Invoke(3);


            if (p_GetCanceledDelegate != null && p_GetCanceledDelegate())
                return;

            CalculationUtility.CalculateEarlyDatesSummary(p_SetOriginal, p_TaskNodeList, p_UniqueIDList);
            // Total float is calculated only after both passes and the summary early dates have
            // updated the nodes.
            CalculationUtility.CalculateTotalFloat(p_Project, p_TaskNodeList);

            // Update Count on Detailed status window
            p_CurrentCountDelegate?.Invoke(4);

            if (p_GetCanceledDelegate != null && p_GetCanceledDelegate())
                return;

            CalculationUtility.CalculateCriticalPath(p_ScheduleFromStart, p_SetOriginal, p_TaskNodeList, p_UsePercentComplete);

            // Update Count on Detailed status window
            p_CurrentCountDelegate?.Invoke(5);

            if (p_GetCanceledDelegate != null && p_GetCanceledDelegate())
                return;

            // Summary criticality comes last, after every task's own criticality is set.
            CalculationUtility.CalculateCriticalPathSummary(p_SetOriginal, p_TaskNodeList, p_UniqueIDList);

            // Update Count on Detailed status window
            p_CurrentCountDelegate?.Invoke(6);
        }

        /// <summary>
        /// The body is empty, so disposing releases nothing, and the workbook and both projects
        /// stay referenced by the instance.
        /// </summary>
        public void Dispose()
        {
        }
    }
}
