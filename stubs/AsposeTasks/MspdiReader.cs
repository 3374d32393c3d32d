// Stands in for Aspose.Tasks: reading a Microsoft Project XML (MSPDI) file into the project object model.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml;
using System.Xml.Linq;

namespace Aspose.Tasks
{
    internal static class MspdiReader
    {
        private static XElement E(XElement p_Parent, string p_Name) => p_Parent?.Elements().FirstOrDefault(x => x.Name.LocalName == p_Name);
        private static IEnumerable<XElement> All(XElement p_Parent, string p_Name) => p_Parent?.Elements().Where(x => x.Name.LocalName == p_Name) ?? Enumerable.Empty<XElement>();
        private static string S(XElement p_Parent, string p_Name) => E(p_Parent, p_Name)?.Value;
        private static int I(XElement p, string n, int d = 0) => int.TryParse(S(p, n), NumberStyles.Integer, CultureInfo.InvariantCulture, out int v) ? v : d;
        private static double D(XElement p, string n) => double.TryParse(S(p, n), NumberStyles.Float, CultureInfo.InvariantCulture, out double v) ? v : 0;
        private static bool B(XElement p, string n, bool d = false) => S(p, n) == null ? d : S(p, n) == "1" || S(p, n) == "true";
        private static DateTime T(XElement p, string n) => S(p, n) == null ? DateTime.MinValue : DateTime.Parse(S(p, n), CultureInfo.InvariantCulture);
        private static TimeSpan Span(XElement p, string n) => S(p, n) == null ? TimeSpan.Zero : XmlConvert.ToTimeSpan(S(p, n));
        private static TimeUnitType U(XElement p, string n, TimeUnitType d) =>
            S(p, n) != null && Enum.IsDefined(typeof(TimeUnitType), I(p, n)) ? (TimeUnitType)I(p, n) : d;

        /// <summary>
        /// Reads the project settings, calendars, extended attribute definitions, tasks, links,
        /// resources and assignments. Baselines, timephased data and outline codes are not read in
        /// this stub, while Aspose.Tasks loads them from MSPDI files.
        /// </summary>
        internal static void Read(Project p_Project, string p_FileName)
        {
            XElement root = XDocument.Load(p_FileName).Root;
            if (root == null || root.Name.LocalName != "Project") throw new TasksReadingException("Not a Microsoft Project XML file.");

            p_Project.MinutesPerDay = I(root, "MinutesPerDay", 480);
            p_Project.MinutesPerWeek = I(root, "MinutesPerWeek", 2400);
            p_Project.DaysPerMonth = I(root, "DaysPerMonth", 20);
            if (S(root, "StartDate") != null) p_Project.StartDate = T(root, "StartDate");
            p_Project.SetRaw(Prj.Name, S(root, "Name") ?? S(root, "Title"));
            p_Project.SetRaw(Prj.CurrencySymbol, S(root, "CurrencySymbol") ?? "$");
            p_Project.SetRaw(Prj.DurationFormat, U(root, "DurationFormat", TimeUnitType.Day));
            p_Project.SetRaw(Prj.ShowProjectSummaryTask, B(root, "ShowProjectSummaryTask"));
            p_Project.SetRaw(Prj.ScheduleFromStart, new NullableBool(B(root, "ScheduleFromStart", true)));
            var labels = p_Project.DisplayOptions;
            labels.MinuteLabel = (MinuteLabelDisplay)I(root, "MinuteLabelDisplay", (int)labels.MinuteLabel);
            labels.HourLabel = (HourLabelDisplay)I(root, "HourLabelDisplay", (int)labels.HourLabel);
            labels.DayLabel = (DayLabelDisplay)I(root, "DayLabelDisplay", (int)labels.DayLabel);
            labels.WeekLabel = (WeekLabelDisplay)I(root, "WeekLabelDisplay", (int)labels.WeekLabel);
            labels.MonthLabel = (MonthLabelDisplay)I(root, "MonthLabelDisplay", (int)labels.MonthLabel);

            ReadCalendars(p_Project, root);
            var projectCalendar = p_Project.Calendars.GetByUid(I(root, "CalendarUID", 1)) ?? p_Project.Calendars.First();
            p_Project.SetRaw(Prj.Calendar, projectCalendar);

            var definitions = new Dictionary<string, ExtendedAttributeDefinition>();
            foreach (var x in All(E(root, "ExtendedAttributes"), "ExtendedAttribute"))
            {
                var def = new ExtendedAttributeDefinition { FieldId = S(x, "FieldID"), FieldName = S(x, "FieldName"), Alias = S(x, "Alias") };
                definitions[def.FieldId] = def;
                p_Project.ExtendedAttributes.Add(def);
            }

            var byUid = new Dictionary<int, Task>();
            var stack = new List<Task>();
            foreach (var x in All(E(root, "Tasks"), "Task").Where(x => !B(x, "IsNull")))
            {
                int uid = I(x, "UID");
                Task task = uid == 0 ? p_Project.RootTask : new Task(p_Project);
                ReadTask(p_Project, task, x, definitions);
                byUid[uid] = task;
                if (uid == 0) { stack.Clear(); stack.Add(task); continue; }
                int level = Math.Max(1, task.Get(Tsk.OutlineLevel));
                if (stack.Count == 0) stack.Add(p_Project.RootTask);
                while (stack.Count > level) stack.RemoveAt(stack.Count - 1);
                Task parent = stack[stack.Count - 1];
                task.ParentTask = parent;
                parent.ChildList.Add(task);
                stack.Add(task);
            }
            if (!p_Project.RootTask.Has(Tsk.Name)) p_Project.RootTask.SetRaw(Tsk.Name, p_Project.Get(Prj.Name));

            foreach (var x in All(E(root, "Tasks"), "Task").Where(x => !B(x, "IsNull")))
                foreach (var l in All(x, "PredecessorLink"))
                    if (byUid.TryGetValue(I(l, "PredecessorUID"), out Task pred) && !B(l, "CrossProject"))
                        p_Project.LinkList.Add(new TaskLink(pred, byUid[I(x, "UID")], (TaskLinkType)I(l, "Type", 1), I(l, "LinkLag"), U(l, "LagFormat", TimeUnitType.Day)));

            var resources = new Dictionary<int, Resource>();
            foreach (var x in All(E(root, "Resources"), "Resource").Where(x => !B(x, "IsNull")))
            {
                var r = new Resource();
                r.SetRaw(Rsc.Uid, I(x, "UID")); r.SetRaw(Rsc.Id, I(x, "ID")); r.SetRaw(Rsc.Name, S(x, "Name"));
                r.SetRaw(Rsc.Type, (ResourceType)I(x, "Type", 1)); r.SetRaw(Rsc.MaxUnits, S(x, "MaxUnits") == null ? 1.0 : D(x, "MaxUnits"));
                r.SetRaw(Rsc.StandardRate, (decimal)D(x, "StandardRate")); r.SetRaw(Rsc.OvertimeRate, (decimal)D(x, "OvertimeRate"));
                r.SetRaw(Rsc.CostPerUse, (decimal)D(x, "CostPerUse")); r.SetRaw(Rsc.AccrueAt, (CostAccrualType)I(x, "AccrueAt", 3));
                r.SetRaw(Rsc.MaterialLabel, S(x, "MaterialLabel")); r.SetRaw(Rsc.Initials, S(x, "Initials"));
                r.SetRaw(Rsc.Group, S(x, "Group")); r.SetRaw(Rsc.Code, S(x, "Code"));
                r.SetRaw(Rsc.Calendar, p_Project.Calendars.GetByUid(I(x, "CalendarUID", -1)));
                resources[I(x, "UID")] = r;
                p_Project.ResourceList.Add(r);
            }

            foreach (var x in All(E(root, "Assignments"), "Assignment"))
            {
                if (!byUid.TryGetValue(I(x, "TaskUID"), out Task task)) continue;
                var a = new ResourceAssignment { Task = task };
                resources.TryGetValue(I(x, "ResourceUID", -65535), out Resource r);
                a.SetRaw(Asn.Resource, r);
                a.SetRaw(Asn.Units, S(x, "Units") == null ? 1.0 : D(x, "Units"));
                a.SetRaw(Asn.Work, p_Project.GetDuration(Span(x, "Work"), TimeUnitType.Hour));
                a.SetRaw(Asn.OvertimeWork, p_Project.GetDuration(Span(x, "OvertimeWork"), TimeUnitType.Hour));
                a.SetRaw(Asn.Cost, (decimal)D(x, "Cost") / 100m);
                a.SetRaw(Asn.WorkContour, (WorkContourType)I(x, "WorkContour"));
                p_Project.AssignmentList.Add(a);
            }
        }

        private static void ReadTask(Project p_Project, Task p_Task, XElement x, Dictionary<string, ExtendedAttributeDefinition> p_Definitions)
        {
            p_Task.SetRaw(Tsk.Uid, I(x, "UID")); p_Task.SetRaw(Tsk.Id, I(x, "ID")); p_Task.SetRaw(Tsk.Name, S(x, "Name"));
            p_Task.SetRaw(Tsk.Guid, S(x, "GUID")); p_Task.SetRaw(Tsk.OutlineNumber, S(x, "OutlineNumber"));
            p_Task.SetRaw(Tsk.OutlineLevel, I(x, "OutlineLevel", I(x, "UID") == 0 ? 0 : 1));
            p_Task.SetRaw(Tsk.Type, (TaskType)I(x, "Type", 1));
            p_Task.SetRaw(Tsk.Priority, I(x, "Priority", 500));
            foreach (var k in new[] { Tsk.PercentComplete, Tsk.PercentWorkComplete, Tsk.PhysicalPercentComplete })
                p_Task.SetRaw(k, I(x, k.Name));
            foreach (var k in new[] { Tsk.Start, Tsk.Finish, Tsk.ConstraintDate, Tsk.EarlyStart, Tsk.EarlyFinish, Tsk.LateStart,
                                      Tsk.LateFinish, Tsk.ActualStart, Tsk.ActualFinish, Tsk.Created, Tsk.Resume })
                p_Task.SetRaw(k, T(x, k.Name));
            foreach (var k in new[] { Tsk.IsSummary, Tsk.IsSubproject, Tsk.IsExternalTask })
                if (S(x, k.Name) != null) p_Task.SetRaw(k, B(x, k.Name));
            foreach (var k in new[] { Tsk.IsManual, Tsk.IsCritical, Tsk.IsMilestone, Tsk.IgnoreResourceCalendar, Tsk.LevelAssignments,
                                      Tsk.LevelingCanSplit, Tsk.IsOverallocated, Tsk.IsRecurring, Tsk.IsSubprojectReadOnly, Tsk.IsRollup,
                                      Tsk.IsEffortDriven, Tsk.IsEstimated })
                p_Task.SetRaw(k, new NullableBool(B(x, k.Name)));
            p_Task.SetRaw(Tsk.IsActive, new NullableBool(B(x, "Active", true)));
            p_Task.SetRaw(Tsk.SubprojectName, S(x, "SubprojectName"));
            p_Task.SetRaw(Tsk.ConstraintType, (ConstraintType)I(x, "ConstraintType"));
            p_Task.SetRaw(Tsk.Calendar, p_Project.Calendars.GetByUid(I(x, "CalendarUID", -1)));
            p_Task.SetRaw(Tsk.Cost, (decimal)D(x, "Cost") / 100m); p_Task.SetRaw(Tsk.ActualCost, (decimal)D(x, "ActualCost") / 100m);
            p_Task.SetRaw(Tsk.RemainingCost, (decimal)D(x, "RemainingCost") / 100m);
            p_Task.SetRaw(Tsk.FixedCost, D(x, "FixedCost") / 100); p_Task.SetRaw(Tsk.CV, D(x, "CV") / 100);
            p_Task.SetRaw(Tsk.FreeSlackTimeSpan, TimeSpan.FromMinutes(I(x, "FreeSlack") / 10.0));
            p_Task.SetRaw(Tsk.TotalSlackTimeSpan, TimeSpan.FromMinutes(I(x, "TotalSlack") / 10.0));
            p_Task.SetRaw(Tsk.EarnedValueMethod, (EarnedValueMethodType)I(x, "EarnedValueMethod"));
            p_Task.SetRaw(Tsk.FixedCostAccrual, (CostAccrualType)I(x, "FixedCostAccrual", 3));
            TimeUnitType format = U(x, "DurationFormat", TimeUnitType.Null);
            p_Task.SetRaw(Tsk.DurationFormat, format);
            TimeUnitType unit = format == TimeUnitType.Null ? p_Project.Get(Prj.DurationFormat) : format;
            foreach (var k in new[] { Tsk.Duration, Tsk.ActualDuration, Tsk.RemainingDuration })
                p_Task.SetRaw(k, p_Project.GetDuration(Span(x, k.Name), unit));
            foreach (var k in new[] { Tsk.Work, Tsk.ActualWork, Tsk.RegularWork, Tsk.RemainingWork, Tsk.OvertimeWork })
                p_Task.SetRaw(k, p_Project.GetDuration(Span(x, k.Name), TimeUnitType.Hour));
            foreach (var a in All(x, "ExtendedAttribute"))
            {
                p_Definitions.TryGetValue(S(a, "FieldID") ?? "", out var def);
                var attr = new ExtendedAttribute { AttributeDefinition = def ?? new ExtendedAttributeDefinition { FieldId = S(a, "FieldID") }, RawValue = S(a, "Value") };
                if (attr.RawValue != null && attr.RawValue.StartsWith("P")) attr.RawDuration = p_Project.GetDuration(XmlConvert.ToTimeSpan(attr.RawValue), U(a, "DurationFormat", unit));
                p_Task.AttributeList.Add(attr);
            }
        }

        /// <summary>Week days (DayType 1 = Sunday .. 7 = Saturday) with their working times, and exceptions (DayType 0
        /// or an Exceptions list) over date ranges; a calendar with a base calendar takes the days it leaves out from it.</summary>
        private static void ReadCalendars(Project p_Project, XElement p_Root)
        {
            var list = All(E(p_Root, "Calendars"), "Calendar").ToList();
            if (list.Count == 0) return;
            var calendars = new List<(Calendar cal, int baseUid)>();
            foreach (var x in list)
            {
                var cal = new Calendar { Uid = I(x, "UID"), Name = S(x, "Name") };
                foreach (var wd in All(E(x, "WeekDays"), "WeekDay"))
                {
                    var times = Times(wd);
                    int type = I(wd, "DayType");
                    if (type >= 1 && type <= 7) cal.WeekDays[(DayOfWeek)(type - 1)] = times;
                    else if (type == 0) cal.Exceptions.Add(new CalendarException { FromDate = T(E(wd, "TimePeriod"), "FromDate"), ToDate = T(E(wd, "TimePeriod"), "ToDate"), Times = times });
                }
                foreach (var ex in All(E(x, "Exceptions"), "Exception"))
                    cal.Exceptions.Add(new CalendarException { FromDate = T(E(ex, "TimePeriod"), "FromDate"), ToDate = T(E(ex, "TimePeriod"), "ToDate"), Times = Times(ex) });
                calendars.Add((cal, I(x, "BaseCalendarUID", -1)));
            }
            // the default calendar made with the empty project is replaced by the file's calendars
            p_Project.Calendars.Clear();
            foreach (var c in calendars) { c.cal.BaseCalendar = calendars.FirstOrDefault(b => b.cal.Uid == c.baseUid).cal; p_Project.Calendars.Add(c.cal); }
        }

        private static List<TimeSpan[]> Times(XElement p_Day)
        {
            if (!B(p_Day, "DayWorking")) return new List<TimeSpan[]>();
            return All(E(p_Day, "WorkingTimes"), "WorkingTime").Select(w =>
            {
                TimeSpan from = TimeSpan.Parse(S(w, "FromTime"), CultureInfo.InvariantCulture), to = TimeSpan.Parse(S(w, "ToTime"), CultureInfo.InvariantCulture);
                return new[] { from, to <= from ? to + TimeSpan.FromDays(1) : to };
            }).ToList();
        }
    }
}
