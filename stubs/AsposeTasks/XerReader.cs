// Stands in for Aspose.Tasks: reading a Primavera P6 XER export (tables PROJECT, PROJWBS, TASK, TASKPRED) or a P6 XML
// export (Project, WBS, Activity, Relationship) into the model.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace Aspose.Tasks
{
    internal static class XerReader
    {
        /// <summary>Tables by name, each a list of rows (field name to value), from %T, %F and %R lines.</summary>
        private static Dictionary<string, List<Dictionary<string, string>>> Tables(string p_FileName)
        {
            var tables = new Dictionary<string, List<Dictionary<string, string>>>();
            List<Dictionary<string, string>> rows = null;
            string[] fields = null;
            foreach (var line in File.ReadAllLines(p_FileName))
            {
                var cells = line.Split('\t');
                if (cells[0] == "%T") tables[cells[1]] = rows = new List<Dictionary<string, string>>();
                else if (cells[0] == "%F") fields = cells.Skip(1).ToArray();
                else if (cells[0] == "%R" && rows != null && fields != null)
                    rows.Add(fields.Select((f, i) => new { f, v = i + 1 < cells.Length ? cells[i + 1] : "" }).ToDictionary(p => p.f, p => p.v));
            }
            return tables;
        }

        private static string V(Dictionary<string, string> r, string f) => r.TryGetValue(f, out var v) ? v : "";
        private static double N(Dictionary<string, string> r, string f) => double.TryParse(V(r, f), NumberStyles.Float, CultureInfo.InvariantCulture, out var d) ? d : 0;
        private static DateTime Dt(Dictionary<string, string> r, string f) => DateTime.TryParse(V(r, f), CultureInfo.InvariantCulture, DateTimeStyles.None, out var d) ? d : DateTime.MinValue;
        private static List<Dictionary<string, string>> Rows(Dictionary<string, List<Dictionary<string, string>>> t, string n) =>
            t.TryGetValue(n, out var rows) ? rows : new List<Dictionary<string, string>>();

        /// <summary>The P6 XML elements as rows of the XER tables with the same meaning.</summary>
        private static Dictionary<string, List<Dictionary<string, string>>> XmlTables(string p_FileName)
        {
            var all = XDocument.Load(p_FileName).Descendants().ToList();
            List<Dictionary<string, string>> Map(string element, params string[] pairs) => all.Where(e => e.Name.LocalName == element).Select(e =>
            {
                var row = new Dictionary<string, string>();
                for (int i = 0; i < pairs.Length; i += 2)
                    row[pairs[i]] = e.Elements().FirstOrDefault(c => c.Name.LocalName == pairs[i + 1])?.Value ?? "";
                return row;
            }).ToList();
            var tables = new Dictionary<string, List<Dictionary<string, string>>>
            {
                ["PROJECT"] = Map("Project", "proj_id", "ObjectId", "proj_short_name", "Id", "plan_start_date", "PlannedStartDate"),
                ["PROJWBS"] = Map("WBS", "wbs_id", "ObjectId", "proj_id", "ProjectObjectId", "parent_wbs_id", "ParentObjectId", "wbs_name", "Name"),
                ["TASK"] = Map("Activity", "task_id", "ObjectId", "proj_id", "ProjectObjectId", "wbs_id", "WBSObjectId", "task_code", "Id", "task_name", "Name",
                    "target_drtn_hr_cnt", "PlannedDuration", "remain_drtn_hr_cnt", "RemainingDuration", "early_start_date", "StartDate", "early_end_date", "FinishDate",
                    "late_start_date", "LateStartDate", "late_end_date", "LateFinishDate", "act_start_date", "ActualStartDate", "act_end_date", "ActualFinishDate",
                    "total_float_hr_cnt", "TotalFloat", "free_float_hr_cnt", "FreeFloat", "phys_complete_pct", "PhysicalPercentComplete", "task_type", "Type"),
                ["TASKPRED"] = Map("Relationship", "task_id", "SuccessorActivityObjectId", "pred_task_id", "PredecessorActivityObjectId", "pred_type", "Type", "lag_hr_cnt", "Lag")
            };
            // XML gives the link type as words ("Finish to Start") and has no project node among the WBS elements
            foreach (var r in tables["TASKPRED"]) r["pred_type"] = "PR_" + string.Concat(r["pred_type"].Split(' ').Where(w => w != "to").Select(w => w.Substring(0, 1)));
            foreach (var p in tables["PROJECT"])
            {
                foreach (var w in tables["PROJWBS"].Where(w => w["proj_id"] == p["proj_id"] && w["parent_wbs_id"] == "")) w["parent_wbs_id"] = "P" + p["proj_id"];
                tables["PROJWBS"].Add(new Dictionary<string, string> { ["wbs_id"] = "P" + p["proj_id"], ["proj_id"] = p["proj_id"], ["proj_node_flag"] = "Y" });
            }
            return tables;
        }

        internal static void Read(Project p_Project, string p_FileName, int p_ProjectUid, bool p_Xml = false)
        {
            var tables = p_Xml ? XmlTables(p_FileName) : Tables(p_FileName);
            var project = Rows(tables, "PROJECT").FirstOrDefault(r => p_ProjectUid == 0 || V(r, "proj_id") == p_ProjectUid.ToString(CultureInfo.InvariantCulture))
                ?? throw new TasksReadingException("The XER file holds no project" + (p_ProjectUid == 0 ? "." : " " + p_ProjectUid + "."));
            string projId = V(project, "proj_id");
            p_Project.SetRaw(Prj.Name, V(project, "proj_short_name"));
            p_Project.SetRaw(Prj.DurationFormat, TimeUnitType.Hour);
            p_Project.SetRaw(Prj.ShowProjectSummaryTask, true);
            p_Project.SetRaw(Prj.CurrencySymbol, "$");
            if (Dt(project, "plan_start_date") != DateTime.MinValue) p_Project.StartDate = Dt(project, "plan_start_date");
            p_Project.RootTask.SetRaw(Tsk.Name, V(project, "proj_short_name"));

            // WBS elements become summary tasks, activities their children
            var wbs = Rows(tables, "PROJWBS").Where(r => V(r, "proj_id") == projId).ToList();
            var byWbs = new Dictionary<string, Task>();
            int uid = 1, id = 1;
            Task Make(Task parent, string name)
            {
                var t = new Task(p_Project) { ParentTask = parent };
                t.SetRaw(Tsk.Uid, uid++); t.SetRaw(Tsk.Id, id++); t.SetRaw(Tsk.Name, name);
                t.SetRaw(Tsk.OutlineLevel, parent.Get(Tsk.OutlineLevel) + 1);
                parent.ChildList.Add(t);
                return t;
            }
            void AddWbs(string parentId, Task parent)
            {
                foreach (var w in wbs.Where(r => V(r, "parent_wbs_id") == parentId && V(r, "proj_node_flag") != "Y"))
                {
                    byWbs[V(w, "wbs_id")] = Make(parent, V(w, "wbs_name"));
                    AddWbs(V(w, "wbs_id"), byWbs[V(w, "wbs_id")]);
                }
            }
            var node = wbs.FirstOrDefault(r => V(r, "proj_node_flag") == "Y");
            if (node != null) { byWbs[V(node, "wbs_id")] = p_Project.RootTask; AddWbs(V(node, "wbs_id"), p_Project.RootTask); }

            var byTaskId = new Dictionary<string, Task>();
            foreach (var r in Rows(tables, "TASK").Where(r => V(r, "proj_id") == projId))
            {
                byWbs.TryGetValue(V(r, "wbs_id"), out Task parent);
                Task t = Make(parent ?? p_Project.RootTask, V(r, "task_name"));
                t.SetRaw(Tsk.ActivityId, V(r, "task_code"));
                DateTime start = Dt(r, "act_start_date") != DateTime.MinValue ? Dt(r, "act_start_date") : Dt(r, "early_start_date");
                DateTime finish = Dt(r, "act_end_date") != DateTime.MinValue ? Dt(r, "act_end_date") : Dt(r, "early_end_date");
                t.SetRaw(Tsk.Start, start); t.SetRaw(Tsk.Finish, finish);
                t.SetRaw(Tsk.EarlyStart, Dt(r, "early_start_date")); t.SetRaw(Tsk.EarlyFinish, Dt(r, "early_end_date"));
                t.SetRaw(Tsk.LateStart, Dt(r, "late_start_date")); t.SetRaw(Tsk.LateFinish, Dt(r, "late_end_date"));
                t.SetRaw(Tsk.ActualStart, Dt(r, "act_start_date")); t.SetRaw(Tsk.ActualFinish, Dt(r, "act_end_date"));
                t.SetRaw(Tsk.DurationFormat, TimeUnitType.Hour);
                t.SetRaw(Tsk.Duration, p_Project.GetDuration(N(r, "target_drtn_hr_cnt"), TimeUnitType.Hour));
                t.SetRaw(Tsk.RemainingDuration, p_Project.GetDuration(N(r, "remain_drtn_hr_cnt"), TimeUnitType.Hour));
                t.SetRaw(Tsk.TotalSlackTimeSpan, TimeSpan.FromHours(N(r, "total_float_hr_cnt")));
                t.SetRaw(Tsk.FreeSlackTimeSpan, TimeSpan.FromHours(N(r, "free_float_hr_cnt")));
                t.SetRaw(Tsk.PercentComplete, (int)N(r, "phys_complete_pct"));
                t.SetRaw(Tsk.IsCritical, new NullableBool(V(r, "driving_path_flag") == "Y" || (V(r, "total_float_hr_cnt") != "" && N(r, "total_float_hr_cnt") <= 0)));
                t.SetRaw(Tsk.IsMilestone, new NullableBool(V(r, "task_type").Contains("Mile")));
                byTaskId[V(r, "task_id")] = t;
            }

            var types = new Dictionary<string, TaskLinkType> { { "PR_FS", TaskLinkType.FinishToStart }, { "PR_SS", TaskLinkType.StartToStart }, { "PR_FF", TaskLinkType.FinishToFinish }, { "PR_SF", TaskLinkType.StartToFinish } };
            foreach (var r in Rows(tables, "TASKPRED"))
                if (byTaskId.TryGetValue(V(r, "pred_task_id"), out Task pred) && byTaskId.TryGetValue(V(r, "task_id"), out Task succ))
                    p_Project.LinkList.Add(new TaskLink(pred, succ, types.TryGetValue(V(r, "pred_type"), out var lt) ? lt : TaskLinkType.FinishToStart,
                        (int)(N(r, "lag_hr_cnt") * 600), TimeUnitType.Hour));
            // WBS summaries and the project span their activities
            p_Project.RollUp(p_Project.RootTask);
        }
    }
}
