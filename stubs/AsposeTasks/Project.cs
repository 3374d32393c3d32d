// Stands in for Aspose.Tasks: the project object model (project, tasks, links, resources, assignments, extended
// attributes), loading Microsoft Project XML and Primavera P6 XER and XML files and recalculating task dates.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace Aspose.Tasks
{
    public class LoadOptions
    {
        public PrimaveraReadOptions PrimaveraReadOptions { get; set; }
    }

    public class PrimaveraReadOptions
    {
        public bool PreserveUids { get; set; }
        public int ProjectUid { get; set; }
    }

    public class ProjectFileInfo
    {
        internal ProjectFileInfo(FileFormat p_Format) { ProjectFileFormat = p_Format; }
        public FileFormat ProjectFileFormat { get; }
    }

    /// <summary>Thrown when a file cannot be read, among them binary .mpp files, which this stand-in does not read.</summary>
    public class TasksReadingException : Exception
    {
        public TasksReadingException(string p_Message, Exception p_Inner = null) : base(p_Message, p_Inner) { }
    }

    public class DisplayOptions
    {
        public MinuteLabelDisplay MinuteLabel { get; set; } = MinuteLabelDisplay.MediumString;
        public HourLabelDisplay HourLabel { get; set; } = HourLabelDisplay.MediumString;
        public DayLabelDisplay DayLabel { get; set; } = DayLabelDisplay.LongString;
        public WeekLabelDisplay WeekLabel { get; set; } = WeekLabelDisplay.MediumString;
        public MonthLabelDisplay MonthLabel { get; set; } = MonthLabelDisplay.MediumString;
    }

    public class Project : PropertyHolder<PrjKey>
    {
        internal readonly List<TaskLink> LinkList = new List<TaskLink>();
        internal readonly List<Resource> ResourceList = new List<Resource>();
        internal readonly List<ResourceAssignment> AssignmentList = new List<ResourceAssignment>();
        internal DateTime StartDate = DateTime.Today.AddHours(8);

        public Project()
        {
            Calendars.Add(Calendar.MakeStandard(1, "Standard"));
            SetRaw(Prj.Calendar, Calendars.GetByUid(1));
            SetRaw(Prj.DurationFormat, TimeUnitType.Day);
            SetRaw(Prj.ScheduleFromStart, new NullableBool(true));
            RootTask = new Task(this) { };
            RootTask.SetRaw(Tsk.Uid, 0);
            RootTask.SetRaw(Tsk.Id, 0);
            TaskLinks = new TaskLinkCollection(LinkList);
            Resources = new ResourceCollection(ResourceList);
            ResourceAssignments = new ResourceAssignmentCollection(AssignmentList);
        }

        public Project(string p_FileName) : this(p_FileName, new LoadOptions()) { }

        public Project(string p_FileName, LoadOptions p_Options) : this()
        {
            switch (GetProjectFileInfo(p_FileName).ProjectFileFormat)
            {
                case FileFormat.Xml: MspdiReader.Read(this, p_FileName); break;
                // PreserveUids is never passed on, so it has no effect in this stub; Aspose.Tasks
                // uses it to keep the task UIDs from the Primavera file.
                case FileFormat.Xer: XerReader.Read(this, p_FileName, p_Options?.PrimaveraReadOptions?.ProjectUid ?? 0); break;
                case FileFormat.PrimaveraP6XML: XerReader.Read(this, p_FileName, p_Options?.PrimaveraReadOptions?.ProjectUid ?? 0, true); break;
                // A binary .mpp file throws here, unlike Aspose.Tasks, which reads .mpp files.
                case FileFormat.MPP:
                    throw new TasksReadingException("'" + Path.GetFileName(p_FileName) + "' is a binary Microsoft Project file (.mpp), which cannot be read here. Save it as Microsoft Project XML (.xml) and import that file.");
                default:
                    throw new TasksReadingException("'" + Path.GetFileName(p_FileName) + "' is not a schedule file that can be read (Microsoft Project XML, Primavera P6 XER or P6 XML).");
            }
            if (RootTask.Get(Tsk.OutlineNumber) == null) RootTask.SetRaw(Tsk.OutlineNumber, "0");
            NumberOutline(RootTask, "");
        }

        // Outline numbers the file leaves out are worked out from the task tree (1, 1.1, 1.2, 2 ...).
        private static void NumberOutline(Task p_Parent, string p_Prefix)
        {
            int i = 0;
            foreach (var t in p_Parent.ChildList)
            {
                string number = p_Prefix + ++i;
                if (t.Get(Tsk.OutlineNumber) == null) t.SetRaw(Tsk.OutlineNumber, number);
                NumberOutline(t, number + ".");
            }
        }

        public Task RootTask { get; internal set; }
        public TaskLinkCollection TaskLinks { get; }
        public ResourceCollection Resources { get; }
        public ResourceAssignmentCollection ResourceAssignments { get; }
        public CalendarCollection Calendars { get; } = new CalendarCollection();
        public ExtendedAttributeDefinitionCollection ExtendedAttributes { get; } = new ExtendedAttributeDefinitionCollection();
        public DisplayOptions DisplayOptions { get; } = new DisplayOptions();
        /// <summary>
        /// Nothing in this stub reads this setting. In Automatic mode, Aspose.Tasks recalculates
        /// dependent fields as values are set, whereas here dates change only through an explicit
        /// Recalculate call.
        /// </summary>
        public CalculationMode CalculationMode { get; set; } = CalculationMode.Automatic;
        public int MinutesPerDay { get; set; } = 480;
        public int MinutesPerWeek { get; set; } = 2400;
        public int DaysPerMonth { get; set; } = 20;
        public string Name => Get(Prj.Name);

        public static ProjectFileInfo GetProjectFileInfo(string p_FileName)
        {
            var head = new byte[4096];
            int n;
            using (var fs = File.OpenRead(p_FileName)) n = fs.Read(head, 0, head.Length);
            if (n >= 4 && head[0] == 0xD0 && head[1] == 0xCF && head[2] == 0x11 && head[3] == 0xE0) return new ProjectFileInfo(FileFormat.MPP);
            string text = Encoding.UTF8.GetString(head, 0, n);
            if (text.StartsWith("ERMHDR")) return new ProjectFileInfo(FileFormat.Xer);
            if (text.Contains("<APIBusinessObjects")) return new ProjectFileInfo(FileFormat.PrimaveraP6XML);
            if (text.Contains("<Project")) return new ProjectFileInfo(FileFormat.Xml);
            return new ProjectFileInfo(FileFormat.Unknown);
        }

        public Duration GetDuration(double p_Value, TimeUnitType p_Unit)
        {
            double minutes = p_Value * Duration.MinutesPerUnit(p_Unit, MinutesPerDay, MinutesPerWeek, DaysPerMonth);
            return new Duration(TimeSpan.FromMinutes(minutes), p_Unit, MinutesPerDay, MinutesPerWeek, DaysPerMonth);
        }

        public Duration GetDuration(TimeSpan p_Value, TimeUnitType p_Unit) =>
            new Duration(p_Value, p_Unit, MinutesPerDay, MinutesPerWeek, DaysPerMonth);

        /// <summary>The links that end at the task.</summary>
        public List<TaskLink> GetPredecessors(Task p_Task) => LinkList.Where(l => l.SuccTask == p_Task).ToList();

        /// <summary>Each resource's work and cost become the sums over its assignments.</summary>
        public void RecalculateResourceFields()
        {
            foreach (var r in ResourceList)
            {
                var mine = AssignmentList.Where(a => a.Get(Asn.Resource) == r).ToList();
                r.SetRaw(Rsc.Work, GetDuration(TimeSpan.FromTicks(mine.Sum(a => a.Get(Asn.Work).TimeSpan.Ticks)), TimeUnitType.Hour));
                r.SetRaw(Rsc.Cost, mine.Sum(a => a.Get(Asn.Cost)));
            }
        }

        /// <summary>Each resource starts with its first assigned task and finishes with its last.</summary>
        public void RecalculateResourceStartFinish()
        {
            foreach (var r in ResourceList)
            {
                var tasks = AssignmentList.Where(a => a.Get(Asn.Resource) == r && a.Task != null).Select(a => a.Task).ToList();
                r.SetRaw(Rsc.Start, tasks.Count == 0 ? DateTime.MinValue : tasks.Min(t => t.Get(Tsk.Start)));
                r.SetRaw(Rsc.Finish, tasks.Count == 0 ? DateTime.MinValue : tasks.Max(t => t.Get(Tsk.Finish)));
            }
        }

        internal IEnumerable<Task> AllTasks() => new[] { RootTask }.Concat(RootTask.SelectAllChildTasks());

        internal Calendar CalendarOf(Task p_Task) => p_Task.Get(Tsk.Calendar) ?? Get(Prj.Calendar) ?? Calendars.FirstOrDefault();

        /// <summary>Drops assignments whose task or resource is no longer in the project.</summary>
        public void RemoveInvalidResourceAssignments()
        {
            var tasks = new HashSet<Task>(AllTasks());
            AssignmentList.RemoveAll(a => !tasks.Contains(a.Task) || (a.Get(Asn.Resource) != null && !ResourceList.Contains(a.Get(Asn.Resource))));
        }

        /// <summary>
        /// Forward pass: each automatically scheduled task starts at its own start or, when it has predecessors, at the
        /// latest date its links allow (finish-to-start, start-to-start, finish-to-finish, start-to-finish, with lags),
        /// not before a start-no-earlier-than or must-start-on date; its finish follows from its calendar and duration.
        /// Summary tasks then span their children.
        /// </summary>
        public void Recalculate()
        {
            // This stub changes only Start, Finish, EarlyStart and EarlyFinish of leaf tasks, and
            // Start, Finish and Duration of summary tasks. Late dates, slack and the critical flag
            // keep the values read from the file, while Aspose.Tasks recalculates them too.
            var done = new HashSet<Task>();
            var leaves = AllTasks().Where(t => t.Children.Count == 0).ToList();
            foreach (var t in leaves) Schedule(t, done, new HashSet<Task>());
            RollUp(RootTask);
        }

        private void Schedule(Task p_Task, HashSet<Task> p_Done, HashSet<Task> p_Path)
        {
            if (p_Done.Contains(p_Task) || !p_Path.Add(p_Task)) return;
            Calendar cal = CalendarOf(p_Task);
            Duration dur = p_Task.Get(Tsk.Duration);
            DateTime start = p_Task.Get(Tsk.Start);
            if (start == DateTime.MinValue) start = StartDate;
            if (!(bool)p_Task.Get(Tsk.IsManual))
            {
                var preds = LinkList.Where(l => l.SuccTask == p_Task).ToList();
                if (preds.Count > 0) start = DateTime.MinValue;
                foreach (var link in preds)
                {
                    Schedule(link.PredTask, p_Done, p_Path);
                    Duration lag = GetDuration(TimeSpan.FromMinutes(link.LinkLag / 10.0), link.LagFormat);
                    DateTime anchor = link.LinkType == TaskLinkType.FinishToStart || link.LinkType == TaskLinkType.FinishToFinish
                        ? link.PredTask.Get(Tsk.Finish) : link.PredTask.Get(Tsk.Start);
                    DateTime date = cal.GetFinishDateByStartAndWork(anchor, lag);
                    if (link.LinkType == TaskLinkType.FinishToFinish || link.LinkType == TaskLinkType.StartToFinish)
                        date = cal.GetStartDateFromFinishAndDuration(date, dur);
                    if (date > start) start = date;
                }
                var constraint = p_Task.Get(Tsk.ConstraintType);
                DateTime cDate = p_Task.Get(Tsk.ConstraintDate);
                // Only start-no-earlier-than and must-start-on constraints move the start in this
                // stub; Aspose.Tasks also honours the other constraint types.
                if ((constraint == ConstraintType.StartNoEarlierThan && cDate > start) || constraint == ConstraintType.MustStartOn) start = cDate;
                // a start at the end of a working period moves to the next working time
                if (dur.TimeSpan > TimeSpan.Zero && !dur.IsElapsed) start = cal.GetStartDateFromFinishAndDuration(cal.GetFinishDateByStartAndWork(start, GetDuration(1, TimeUnitType.Minute)), GetDuration(1, TimeUnitType.Minute));
            }
            DateTime finish = cal.GetFinishDateByStartAndWork(start, dur);
            p_Task.SetRaw(Tsk.Start, start);
            p_Task.SetRaw(Tsk.Finish, finish);
            p_Task.SetRaw(Tsk.EarlyStart, start);
            p_Task.SetRaw(Tsk.EarlyFinish, finish);
            p_Done.Add(p_Task);
        }

        internal void RollUp(Task p_Task)
        {
            if (p_Task.Children.Count == 0) return;
            foreach (var c in p_Task.Children) RollUp(c);
            DateTime start = p_Task.Children.Min(c => c.Get(Tsk.Start)), finish = p_Task.Children.Max(c => c.Get(Tsk.Finish));
            p_Task.SetRaw(Tsk.Start, start);
            p_Task.SetRaw(Tsk.Finish, finish);
            var hours = CalendarOf(p_Task).GetWorkingHours(start, finish).WorkingHours;
            p_Task.SetRaw(Tsk.Duration, GetDuration(hours, Get(Prj.DurationFormat)));
        }
    }

    public class Task : PropertyHolder<TaskKey>
    {
        internal readonly Project ParentProject;
        internal readonly List<Task> ChildList = new List<Task>();
        internal readonly List<ExtendedAttribute> AttributeList = new List<ExtendedAttribute>();

        internal Task(Project p_Project) { ParentProject = p_Project; }

        public Task ParentTask { get; internal set; }
        public TaskCollection Children => new TaskCollection(ChildList, this);
        public TaskCollection Predecessors => new TaskCollection(ParentProject.LinkList.Where(l => l.SuccTask == this).Select(l => l.PredTask).ToList(), null);
        public TaskCollection Successors => new TaskCollection(ParentProject.LinkList.Where(l => l.PredTask == this).Select(l => l.SuccTask).ToList(), null);
        public ResourceAssignmentCollection Assignments => new ResourceAssignmentCollection(ParentProject.AssignmentList.Where(a => a.Task == this).ToList());
        public IEnumerable<ExtendedAttribute> ExtendedAttributes => AttributeList;
        public NullableBool IsActive => Get(Tsk.IsActive);

        internal override object DefaultValue(KeyBase<TaskKey> p_Key)
        {
            if (p_Key == Tsk.IsActive) return new NullableBool(true);
            if (p_Key == Tsk.IsSummary) return ChildList.Count > 0;
            if (p_Key == Tsk.DurationFormat) return TimeUnitType.Null;
            if (p_Key.ValueType == typeof(Duration)) return ParentProject.GetDuration(0, ParentProject.Get(Prj.DurationFormat));
            return null;
        }

        public IEnumerable<Task> SelectAllChildTasks() => ChildList.SelectMany(c => new[] { c }.Concat(c.SelectAllChildTasks())).ToList();

        /// <summary>Removes the task, its subtasks, their links and their assignments from the project.</summary>
        public void Delete()
        {
            var gone = new HashSet<Task>(new[] { this }.Concat(SelectAllChildTasks()));
            ParentTask?.ChildList.Remove(this);
            ParentProject.LinkList.RemoveAll(l => gone.Contains(l.PredTask) || gone.Contains(l.SuccTask));
            ParentProject.AssignmentList.RemoveAll(a => gone.Contains(a.Task));
        }
    }

    public class TaskCollection : IEnumerable<Task>
    {
        private readonly List<Task> m_Items;
        private readonly Task m_Parent;
        internal TaskCollection(List<Task> p_Items, Task p_Parent) { m_Items = p_Items; m_Parent = p_Parent; }
        public int Count => m_Items.Count;
        public Task this[int p_Index] => m_Items[p_Index];

        /// <summary>Adds a new automatically scheduled subtask with the next free UID and ID, starting at the project start.</summary>
        public Task Add(string p_Name)
        {
            if (m_Parent == null) throw new InvalidOperationException("Tasks are added to a task's Children.");
            Project project = m_Parent.ParentProject;
            var all = project.AllTasks().ToList();
            var task = new Task(project) { ParentTask = m_Parent };
            task.SetRaw(Tsk.Uid, all.Max(t => t.Get(Tsk.Uid)) + 1);
            task.SetRaw(Tsk.Id, all.Max(t => t.Get(Tsk.Id)) + 1);
            task.SetRaw(Tsk.Name, p_Name);
            task.SetRaw(Tsk.OutlineLevel, m_Parent.Get(Tsk.OutlineLevel) + 1);
            task.SetRaw(Tsk.Start, project.StartDate);
            task.SetRaw(Tsk.Finish, project.StartDate);
            m_Items.Add(task);
            return task;
        }

        public IEnumerator<Task> GetEnumerator() => m_Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class TaskLink
    {
        internal TaskLink(Task p_Pred, Task p_Succ, TaskLinkType p_Type, int p_Lag, TimeUnitType p_LagFormat)
        {
            PredTask = p_Pred; SuccTask = p_Succ; LinkType = p_Type; LinkLag = p_Lag; LagFormat = p_LagFormat;
        }
        public Task PredTask { get; }
        public Task SuccTask { get; }
        public TaskLinkType LinkType { get; set; }
        /// <summary>Lag in tenths of a minute.</summary>
        public int LinkLag { get; set; }
        public TimeUnitType LagFormat { get; set; }
    }

    public class TaskLinkCollection : IEnumerable<TaskLink>
    {
        private readonly List<TaskLink> m_Items;
        internal TaskLinkCollection(List<TaskLink> p_Items) { m_Items = p_Items; }
        public int Count => m_Items.Count;
        public bool Remove(TaskLink p_Link) => m_Items.Remove(p_Link);
        public IEnumerator<TaskLink> GetEnumerator() => m_Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class Resource : PropertyHolder<RscKey> { }

    public class ResourceCollection : IEnumerable<Resource>
    {
        private readonly List<Resource> m_Items;
        internal ResourceCollection(List<Resource> p_Items) { m_Items = p_Items; }
        public int Count => m_Items.Count;
        public List<Resource> ToList() => new List<Resource>(m_Items);
        public IEnumerator<Resource> GetEnumerator() => m_Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class ResourceAssignment : PropertyHolder<AsnKey>
    {
        internal Task Task;
    }

    public class ResourceAssignmentCollection : IEnumerable<ResourceAssignment>
    {
        private readonly List<ResourceAssignment> m_Items;
        internal ResourceAssignmentCollection(List<ResourceAssignment> p_Items) { m_Items = p_Items; }
        public int Count => m_Items.Count;
        public ResourceAssignment this[int p_Index] => m_Items[p_Index];
        public void RemoveAt(int p_Index) => m_Items.RemoveAt(p_Index);
        public IEnumerator<ResourceAssignment> GetEnumerator() => m_Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class ExtendedAttributeDefinition
    {
        public string FieldId { get; internal set; }
        public string FieldName { get; internal set; }
        public string Alias { get; internal set; }
    }

    public class ExtendedAttributeDefinitionCollection : IEnumerable<ExtendedAttributeDefinition>
    {
        private readonly List<ExtendedAttributeDefinition> m_Items = new List<ExtendedAttributeDefinition>();
        internal void Add(ExtendedAttributeDefinition p_Item) => m_Items.Add(p_Item);
        public int Count => m_Items.Count;
        public IEnumerator<ExtendedAttributeDefinition> GetEnumerator() => m_Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>One custom field value of a task; the typed values read the stored text.</summary>
    public class ExtendedAttribute
    {
        internal string RawValue;
        internal Duration RawDuration;
        public ExtendedAttributeDefinition AttributeDefinition { get; internal set; }
        public string TextValue => RawValue;
        public decimal NumericValue => decimal.TryParse(RawValue, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out var d) ? d : 0m;
        public DateTime DateValue => DateTime.TryParse(RawValue, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out var d) ? d : DateTime.MinValue;
        public bool FlagValue => RawValue == "1" || string.Equals(RawValue, "true", StringComparison.OrdinalIgnoreCase);
        public Duration DurationValue => RawDuration;
    }

    /// <summary>
    /// The stand-in has no licensed or evaluation mode of its own: it notes the licence file named and grants nothing.
    /// </summary>
    public class License
    {
        public string LicenseName { get; private set; }
        /// <summary>
        /// Aspose.Tasks loads the named file here and throws when it cannot be found or is not
        /// valid; this stub only stores the name.
        /// </summary>
        public void SetLicense(string p_LicenseName) => LicenseName = p_LicenseName ?? throw new ArgumentNullException(nameof(p_LicenseName));
    }
}
