// Stand-in for DevExpress DevExpress.XtraGantt (GanttControl: a tree list of tasks with a drawn timeline column of task bars).
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;
using DevExpress.Utils.Menu;
using DevExpress.XtraGantt.Chart;
using DevExpress.XtraGantt.Options;
using DevExpress.XtraTreeList;
using DevExpress.XtraTreeList.Nodes;

namespace DevExpress.XtraGantt
{
    public enum GanttTimescaleUnit { Milliseconds, Seconds, Minutes, Hours, Days, Weeks, Months, Quarters, HalfYears, Years, Hour = Hours, Day = Days, Week = Weeks, Month = Months, Quarter = Quarters, Year = Years }
    public enum DependencyType { FinishToStart, StartToStart, FinishToFinish, StartToFinish }
    public enum GanttZoomMode { Default, FitToChart, None }
    public enum GanttChartItemType { Task, SummaryTask, Milestone }

    public class GanttChartMappings
    {
        public string StartDateFieldName { get; set; } = "StartDate";
        public string FinishDateFieldName { get; set; } = "FinishDate";
        public string BaselineStartDateFieldName { get; set; } = "";
        public string BaselineFinishDateFieldName { get; set; } = "";
        public string TextFieldName { get; set; } = "";
        public string PredecessorsFieldName { get; set; } = "";
        public string ProgressFieldName { get; set; } = "";
        public string DurationFieldName { get; set; } = "";
    }
    public class GanttTreeListMappings { readonly GanttControl g; internal GanttTreeListMappings(GanttControl g) { this.g = g; } public string KeyFieldName { get => g.KeyFieldName; set => g.KeyFieldName = value; } public string ParentFieldName { get => g.ParentFieldName; set => g.ParentFieldName = value; } }
    public class GanttDependencyMappings { public string PredecessorFieldName { get; set; } = ""; public string SuccessorFieldName { get; set; } = ""; public string TypeFieldName { get; set; } = ""; public string LagFieldName { get; set; } = ""; }
    /// <summary>One row of the timescale header.</summary>
    public class GanttTimescaleRuler
    {
        public GanttTimescaleRuler(GanttTimescaleUnit unit, int count = 1) { Unit = unit; Count = count; }
        public GanttTimescaleUnit Unit { get; set; }
        public int Count { get; set; }
        public IFormatProvider FormatProvider { get; set; } = System.Globalization.CultureInfo.CurrentCulture;
        public string DisplayFormat { get; set; } = "";
    }
    public class RequestTimescaleRulersEventArgs : EventArgs
    {
        public RequestTimescaleRulersEventArgs(List<GanttTimescaleRuler> rulers, GanttTimescaleUnit unit) { TimescaleRulers = rulers; Unit = unit; }
        public List<GanttTimescaleRuler> TimescaleRulers { get; }
        public GanttTimescaleUnit Unit { get; }
    }
    public delegate void RequestTimescaleRulersEventHandler(object sender, RequestTimescaleRulersEventArgs e);

    public class CustomDrawTimescaleColumnEventArgs : DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs
    {
        public CustomDrawTimescaleColumnEventArgs(GraphicsCache cache, Rectangle bounds, AppearanceObject appearance, DateTime start, DateTime finish) : base(cache, bounds, appearance) { StartDate = start; FinishDate = finish; }
        public DateTime StartDate { get; }
        public DateTime FinishDate { get; }
    }
    public delegate void CustomDrawTimescaleColumnEventHandler(object sender, CustomDrawTimescaleColumnEventArgs e);

    public class GanttTaskPopupMenuShowingEventArgs : EventArgs
    {
        public GanttTaskPopupMenuShowingEventArgs(DXPopupMenu menu, GanttChartHitInfo info) { Menu = menu; Info = info; }
        public DXPopupMenu Menu { get; }
        public DXMenuItemCollection Items => Menu.Items;
        public GanttChartHitInfo Info { get; }
        public bool Allow { get; set; } = true;
    }
    public delegate void GanttTaskPopupMenuShowingEventHandler(object sender, GanttTaskPopupMenuShowingEventArgs e);

    public class GanttChartHitInfo { public TreeListNode Node { get; set; } public Point Point { get; set; } public DateTime Date { get; set; } }

    /// <summary>Task list on the left, timeline on the right: one bar per task from its start to finish date,
    /// a thin baseline bar under it, a diamond for a milestone, a bracket bar for a summary task.</summary>
    public class GanttControl : TreeList
    {
        const string ChartTag = "GanttChart";
        DataGridView Dgv => this;
        DateTime visibleStart, visibleFinish;
        bool rangeSet;
        int splitter = 300;
        public GanttControl()
        {
            OptionsMainTimeRuler.owner = this;
            TreeListMappings = new GanttTreeListMappings(this);
            KeyFieldName = "Id"; ParentFieldName = "ParentId";
            RowTemplate.Height = 22;
        }
        public GanttChartMappings ChartMappings { get; } = new GanttChartMappings();
        public GanttTreeListMappings TreeListMappings { get; }
        public GanttDependencyMappings DependencyMappings { get; } = new GanttDependencyMappings();
        public object DependencySource { get; set; }
        public GanttTimeRulerOptions OptionsMainTimeRuler { get; } = new GanttTimeRulerOptions();
        public GanttSplitterOptions OptionsSplitter { get; } = new GanttSplitterOptions();
        public new GanttOptionsView OptionsView => (GanttOptionsView)base.OptionsView;
        protected override TreeListOptionsView CreateOptionsView() => new GanttOptionsView();
        public GanttZoomMode ZoomMode { get; set; }
        /// <summary>Width of the task list; the timeline takes the rest.</summary>
        public int SplitterPosition { get => splitter; set { splitter = Math.Max(20, value); FitChartColumn(); SplitterPositionChanged?.Invoke(this, EventArgs.Empty); } }
        public event EventHandler SplitterPositionChanged;
        public event RequestTimescaleRulersEventHandler RequestTimescaleRulers;
        public event CustomDrawTimescaleColumnEventHandler CustomDrawTimescaleColumn;
        public event CustomDrawTaskEventHandler CustomDrawTask, CustomPrintTask;
        public event CustomDrawTaskDependencyEventHandler CustomDrawTaskDependency, CustomPrintTaskDependency;
        public event GanttTaskPopupMenuShowingEventHandler TaskPopupMenuShowing;
        public event DevExpress.XtraTreeList.PopupMenuShowingEventHandler TreeListPopupMenuShowing { add => PopupMenuShowing += value; remove => PopupMenuShowing -= value; }

        protected override TreeListNode CreateNode(int id) => new GanttControlNode(id, this);
        Scrolling.GanttChartHScrollBar hscroll;
        /// <summary>Scrolls the timeline: the bar's value is the days from the first task date to the visible start.</summary>
        void PlaceScrollBar()
        {
            int ci = ChartColumnIndex;
            if (ci < 0 || !IsHandleCreated) return;
            if (hscroll == null)
            {
                hscroll = new Scrolling.GanttChartHScrollBar { Height = SystemInformation.HorizontalScrollBarHeight };
                hscroll.Scroll += (s, e) => { var span = GetChartVisibleFinishDate() - GetChartVisibleStartDate(); SetChartVisibleRange(TasksMinDate.Date.AddDays(hscroll.Value - 1), TasksMinDate.Date.AddDays(hscroll.Value - 1) + span); };
                Controls.Add(hscroll);
            }
            var r = GetColumnDisplayRectangle(ci, false);
            hscroll.SetBounds(r.X, ClientSize.Height - hscroll.Height, Math.Max(10, r.Width), hscroll.Height);
            int days = Math.Max(1, (int)Math.Ceiling((TasksMaxDate - TasksMinDate).TotalDays) + 2);
            hscroll.Minimum = 0; hscroll.Maximum = days; hscroll.Value = Math.Max(0, Math.Min(days, (int)(GetChartVisibleStartDate() - TasksMinDate.Date).TotalDays + 1));
        }
        protected override void OnLayout(LayoutEventArgs e) { base.OnLayout(e); PlaceScrollBar(); }
        /// <summary>A Gantt chart prints as a picture (task list and timeline), not as a table.</summary>
        public override DevExpress.XtraPrinting.PrintableTable GetPrintTable() => null;
        /// <summary>The printed picture: the task list and the timeline over the print dates (OptionsPrint's, else the tasks'
        /// days), at least 40 pixels a day.</summary>
        public override Image GetPrintImage()
        {
            int ci = ChartColumnIndex;
            if (ci < 0) return base.GetPrintImage();
            var old = (Width, Dock, rangeSet, visibleStart, visibleFinish);
            var a = OptionsPrint.ChartStartDate ?? TasksMinDate.Date;
            var b = OptionsPrint.ChartFinishDate ?? TasksMaxDate.Date.AddDays(1);
            try
            {
                // undocked for the picture, so that the parent's layout leaves the printed size alone
                Dock = DockStyle.None;
                SetChartVisibleRange(a, b);
                Width += Math.Max(0, (int)Math.Ceiling((b - a).TotalDays * 40) - Dgv.Columns[ci].Width);
                return base.GetPrintImage();
            }
            finally { Width = old.Width; Dock = old.Dock; rangeSet = old.rangeSet; visibleStart = old.visibleStart; visibleFinish = old.visibleFinish; }
        }
        internal override IEnumerable<DataGridViewColumn> ExtraColumns() { yield return new DataGridViewTextBoxColumn { Tag = ChartTag, HeaderText = "", ReadOnly = true, SortMode = DataGridViewColumnSortMode.NotSortable, Resizable = DataGridViewTriState.False, MinimumWidth = 50 }; }
        internal override void AfterColumnsBuilt() => FitChartColumn();
        int ChartColumnIndex { get { for (int i = 0; i < Dgv.Columns.Count; i++) if (Equals(Dgv.Columns[i].Tag, ChartTag)) return i; return -1; } }
        void FitChartColumn()
        {
            int ci = ChartColumnIndex;
            if (ci < 0) return;
            AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None;
            int tree = 0; for (int i = 0; i < Dgv.Columns.Count; i++) if (i != ci) tree += Dgv.Columns[i].Width;
            if (tree > 0 && tree < splitter) { int extra = splitter - tree; for (int i = 0; i < Dgv.Columns.Count; i++) if (i != ci) { Dgv.Columns[i].Width += extra; break; } }
            Dgv.Columns[ci].Width = Math.Max(50, ClientSize.Width - Math.Max(tree, splitter) - (RowHeadersVisible ? RowHeadersWidth : 0) - SystemInformation.VerticalScrollBarWidth);
        }
        protected override void OnSizeChanged(EventArgs e) { base.OnSizeChanged(e); FitChartColumn(); }

        // ----- task dates -----
        DateTime? Date(TreeListNode n, string field) { if (string.IsNullOrEmpty(field)) return null; var v = GetNodeValue(n, field); return v is DateTime d ? d : v is DateTimeOffset o ? o.DateTime : (DateTime?)null; }
        internal DateTime? Start(TreeListNode n) => Date(n, ChartMappings.StartDateFieldName);
        internal DateTime? Finish(TreeListNode n) => Date(n, ChartMappings.FinishDateFieldName);
        internal DateTime? BaseStart(TreeListNode n) => Date(n, ChartMappings.BaselineStartDateFieldName);
        internal DateTime? BaseFinish(TreeListNode n) => Date(n, ChartMappings.BaselineFinishDateFieldName);
        internal GanttChartItemType TypeOf(TreeListNode n) => n.HasChildren ? GanttChartItemType.SummaryTask : Start(n) == Finish(n) ? GanttChartItemType.Milestone : GanttChartItemType.Task;
        IEnumerable<DateTime> AllDates() => AllNodes().SelectMany(n => new[] { Start(n), Finish(n), BaseStart(n), BaseFinish(n) }).Where(d => d.HasValue).Select(d => d.Value);
        public DateTime TasksMinDate => AllDates().DefaultIfEmpty(DateTime.Today).Min();
        public DateTime TasksMaxDate => AllDates().DefaultIfEmpty(DateTime.Today.AddDays(7)).Max();
        void EnsureRange()
        {
            if (rangeSet && visibleFinish > visibleStart) return;
            var a = TasksMinDate; var b = TasksMaxDate;
            var pad = TimeSpan.FromTicks(Math.Max(TimeSpan.FromHours(12).Ticks, (b - a).Ticks / 20));
            visibleStart = a - pad; visibleFinish = b + pad;
        }
        public DateTime GetChartVisibleStartDate() { EnsureRange(); return visibleStart; }
        public DateTime GetChartVisibleFinishDate() { EnsureRange(); return visibleFinish; }
        public void SetChartVisibleRange(DateTime start, DateTime finish) { if (finish <= start) return; visibleStart = start; visibleFinish = finish; rangeSet = true; Invalidate(); }
        public void ScrollChartToDate(DateTime date) { EnsureRange(); var span = visibleFinish - visibleStart; SetChartVisibleRange(date, date + span); }
        public void ScrollChartToTask(TreeListNode node) { var s = Start(node); if (s.HasValue) ScrollChartToDate(s.Value - TimeSpan.FromTicks((GetChartVisibleFinishDate() - GetChartVisibleStartDate()).Ticks / 10)); }
        public override void RefreshDataSource() { rangeSet = false; base.RefreshDataSource(); }
        /// <summary>X of a date inside the chart column's cell bounds.</summary>
        internal float PositionIn(Rectangle cell, DateTime d) { EnsureRange(); return new Services.TimelineService(visibleStart, visibleFinish).PositionOf(d, cell.X, cell.Width); }
        public void ExportToImage(string path) => Export.GanttImageExporter.Export(this, path);
        public new Printing.GanttPrintOptions OptionsPrint { get; } = new Printing.GanttPrintOptions();

        // ----- painting -----
        protected override void OnCellPainting(DataGridViewCellPaintingEventArgs e)
        {
            if (e.ColumnIndex < 0 || !Equals(Dgv.Columns[e.ColumnIndex].Tag, ChartTag)) { base.OnCellPainting(e); return; }
            e.Handled = true;
            e.Graphics.FillRectangle(Brushes.White, e.CellBounds);
            using (var cache = new GraphicsCache(e.Graphics))
            {
                if (e.RowIndex < 0) { var hs = e.Graphics.Save(); e.Graphics.SetClip(e.CellBounds); DrawTimescale(cache, e.CellBounds); e.Graphics.Restore(hs); return; }
                if (e.RowIndex >= shown.Count) return;
                var n = shown[e.RowIndex];
                var gs = e.Graphics.Save();
                e.Graphics.SetClip(e.CellBounds);
                var args = new CustomDrawTaskEventArgs(this, n, cache, e.CellBounds);
                (printing ? CustomPrintTask : CustomDrawTask)?.Invoke(this, args);
                if (!args.Handled) { args.DrawShape(); args.DrawBaseline(); args.DrawRightText(); }
                e.Graphics.Restore(gs);
                e.Graphics.DrawLine(SystemPens.ControlLight, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right, e.CellBounds.Bottom - 1);
            }
        }

        void DrawTimescale(GraphicsCache cache, Rectangle r)
        {
            EnsureRange();
            var rulers = new List<GanttTimescaleRuler> { new GanttTimescaleRuler(OptionsMainTimeRuler.Unit, OptionsMainTimeRuler.Count) };
            RequestTimescaleRulers?.Invoke(this, new RequestTimescaleRulersEventArgs(rulers, OptionsMainTimeRuler.Unit));
            var a = new CustomDrawTimescaleColumnEventArgs(cache, r, new AppearanceObject(), visibleStart, visibleFinish);
            CustomDrawTimescaleColumn?.Invoke(this, a);
            if (a.Handled) return;
            var g = cache.Graphics;
            g.FillRectangle(SystemBrushes.Control, r);
            // Only the first ruler is drawn in this stub, even if a RequestTimescaleRulers handler
            // adds more; DevExpress draws each ruler as its own header row. The coarsening loop
            // below also ignores MinUnit and MaxUnit, which in DevExpress limit how far the zoom
            // can go.
            var ruler = rulers[0];
            // a unit too fine for the width is drawn with a coarser one, so ticks stay at least 40 pixels apart
            var unit = ruler.Unit;
            while (unit < GanttTimescaleUnit.Years && (visibleFinish - visibleStart).TotalDays / UnitDays(unit) > r.Width / 40.0) unit = (GanttTimescaleUnit)((int)unit + 1);
            ruler = new GanttTimescaleRuler(unit, ruler.Count) { FormatProvider = ruler.FormatProvider, DisplayFormat = unit == ruler.Unit ? ruler.DisplayFormat : "" };
            var t = AddIn.TimescaleMath.Floor(visibleStart, ruler.Unit);
            int guard = 0;
            while (t < visibleFinish && guard++ < 500)
            {
                var next = AddIn.TimescaleMath.Next(t, ruler.Unit, Math.Max(1, ruler.Count));
                float x = PositionIn(r, t), x2 = PositionIn(r, next);
                g.DrawLine(SystemPens.ControlDark, x, r.Top, x, r.Bottom);
                if (x2 - x > 20) { var lr = Rectangle.Intersect(new Rectangle((int)x + 2, r.Top, (int)(x2 - x) - 2, r.Height), r); if (lr.Width > 10) TextRenderer.DrawText(g, Label(t, ruler), Font, lr, SystemColors.ControlText, TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis); }
                t = next;
            }
        }
        static double UnitDays(GanttTimescaleUnit u)
        {
            switch (u)
            {
                case GanttTimescaleUnit.Years: return 365; case GanttTimescaleUnit.HalfYears: return 182; case GanttTimescaleUnit.Quarters: return 91;
                case GanttTimescaleUnit.Months: return 30; case GanttTimescaleUnit.Weeks: return 7; case GanttTimescaleUnit.Days: return 1;
                case GanttTimescaleUnit.Hours: return 1 / 24.0; case GanttTimescaleUnit.Minutes: return 1 / 1440.0; case GanttTimescaleUnit.Seconds: return 1 / 86400.0;
                default: return 1 / 86400000.0;
            }
        }
        static string Label(DateTime t, GanttTimescaleRuler r)
        {
            if (!string.IsNullOrEmpty(r.DisplayFormat)) return t.ToString(r.DisplayFormat, r.FormatProvider);
            switch (r.Unit)
            {
                case GanttTimescaleUnit.Years: return t.ToString("yyyy", r.FormatProvider);
                case GanttTimescaleUnit.HalfYears: return "H" + (t.Month <= 6 ? 1 : 2) + " " + t.Year;
                case GanttTimescaleUnit.Quarters: return "Q" + ((t.Month - 1) / 3 + 1) + " " + t.Year;
                case GanttTimescaleUnit.Months: return t.ToString("MMM yyyy", r.FormatProvider);
                case GanttTimescaleUnit.Weeks: case GanttTimescaleUnit.Days: return t.ToString("d", r.FormatProvider);
                default: return t.ToString("t", r.FormatProvider);
            }
        }

        /// <summary>Predecessor/successor node pairs: from DependencySource rows (DependencyMappings), else from each task's predecessor list.</summary>
        IEnumerable<(TreeListNode pred, TreeListNode succ)> Dependencies()
        {
            var byKey = new Dictionary<string, TreeListNode>();
            foreach (var n in AllNodes()) { var k = Convert.ToString(n.GetValue(KeyFieldName)); if (k.Length > 0 && !byKey.ContainsKey(k)) byKey[k] = n; }
            if (DependencySource != null && DependencyMappings.PredecessorFieldName.Length > 0)
            {
                object ds = DependencySource is IListSource ls ? ls.GetList() : DependencySource;
                if (ds is IEnumerable rows)
                    foreach (var row in rows)
                    {
                        var p = DevExpress.XtraPrinting.Native.ExpressionEvaluator.GetField(row, DependencyMappings.PredecessorFieldName);
                        var s = DevExpress.XtraPrinting.Native.ExpressionEvaluator.GetField(row, DependencyMappings.SuccessorFieldName);
                        if (p != null && s != null && byKey.TryGetValue(Convert.ToString(p), out var pn) && byKey.TryGetValue(Convert.ToString(s), out var sn)) yield return (pn, sn);
                    }
                yield break;
            }
            if (ChartMappings.PredecessorsFieldName.Length == 0) yield break;
            foreach (var sn in AllNodes())
            {
                var v = sn.GetValue(ChartMappings.PredecessorsFieldName);
                var keys = v is string str ? str.Split(new[] { ',', ';', ' ' }, StringSplitOptions.RemoveEmptyEntries).Cast<object>() : v is IEnumerable en ? en.Cast<object>() : Enumerable.Empty<object>();
                foreach (var k in keys) if (byKey.TryGetValue(Convert.ToString(k), out var pn)) yield return (pn, sn);
            }
        }

        /// <summary>Dependency arrows: from the predecessor's finish to the successor's start.</summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            int ci = ChartColumnIndex;
            if (ci < 0 || RowCount == 0) return;
            var area = GetColumnDisplayRectangle(ci, false);
            if (area.Width <= 0) return;
            var gs = e.Graphics.Save();
            e.Graphics.SetClip(new Rectangle(area.X, ColumnHeadersVisible ? ColumnHeadersHeight : 0, area.Width, ClientSize.Height));
            using (var cache = new GraphicsCache(e.Graphics))
                foreach (var (pn, sn) in Dependencies())
                {
                    int pr = shown.IndexOf(pn), sr = shown.IndexOf(sn);
                    var pf = Finish(pn); var ss = Start(sn);
                    if (pr < 0 || sr < 0 || pr >= RowCount || sr >= RowCount || !pf.HasValue || !ss.HasValue) continue;
                    var prr = GetCellDisplayRectangle(ci, pr, false); var srr = GetCellDisplayRectangle(ci, sr, false);
                    if (prr.Height == 0 && srr.Height == 0) continue;
                    var args = new CustomDrawTaskDependencyEventArgs(pn, sn, cache);
                    (printing ? CustomPrintTaskDependency : CustomDrawTaskDependency)?.Invoke(this, args);
                    if (args.Handled) continue;
                    var color = args.Appearance.Options.UseBackColor ? args.Appearance.BackColor : Appearance.Dependency.Options.UseBackColor ? Appearance.Dependency.BackColor : Color.DimGray;
                    var cell = new Rectangle(area.X, 0, area.Width, 0);
                    // Every arrow runs from the predecessor's finish to the successor's start,
                    // because the dependency type and lag are not read here; DevExpress places the
                    // arrow's ends by the dependency type (start-to-start, finish-to-finish,
                    // start-to-finish).
                    float x1 = PositionIn(cell, pf.Value), x2 = PositionIn(cell, ss.Value);
                    float y1 = prr.Height > 0 ? prr.Y + prr.Height / 2f : (pr < FirstDisplayedScrollingRowIndex ? 0 : ClientSize.Height), y2 = srr.Height > 0 ? srr.Y + srr.Height / 2f : (sr < FirstDisplayedScrollingRowIndex ? 0 : ClientSize.Height);
                    using (var pen = new Pen(color, 1f) { CustomEndCap = new AdjustableArrowCap(3, 3) })
                        e.Graphics.DrawLines(pen, new[] { new PointF(x1, y1), new PointF(x1 + 6, y1), new PointF(x1 + 6, y2 - Math.Sign(y2 - y1) * 4), new PointF(Math.Max(x2, x1 + 8), y2 - Math.Sign(y2 - y1) * 4) });
                }
            e.Graphics.Restore(gs);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            var t = HitTest(e.X, e.Y);
            int ci = ChartColumnIndex;
            if (e.Button == MouseButtons.Right && ci >= 0 && t.ColumnIndex == ci && TaskPopupMenuShowing != null)
            {
                var info = new GanttChartHitInfo { Point = e.Location, Node = t.RowIndex >= 0 && t.RowIndex < shown.Count ? shown[t.RowIndex] : null };
                var args = new GanttTaskPopupMenuShowingEventArgs(new DXPopupMenu(), info);
                TaskPopupMenuShowing(this, args);
                if (args.Allow && args.Menu.Items.Count > 0) args.Menu.ShowPopup(this, e.Location);
                return;
            }
            base.OnMouseUp(e);
        }
    }

    public class CustomDrawTaskEventArgs : EventArgs
    {
        readonly GanttControl gantt; readonly Rectangle cell;
        internal CustomDrawTaskEventArgs(GanttControl gantt, TreeListNode node, GraphicsCache cache, Rectangle cell)
        {
            this.gantt = gantt; this.cell = cell; Node = node; Cache = cache;
            var type = gantt.TypeOf(node);
            var app = type == GanttChartItemType.SummaryTask ? gantt.Appearance.SummaryTask : type == GanttChartItemType.Milestone ? gantt.Appearance.Milestone : gantt.Appearance.Task;
            Appearance = new TaskAppearance(); Appearance.Assign(app); Appearance.BaselineColor = app.BaselineColor;
            var s = gantt.Start(node); var f = gantt.Finish(node) ?? s;
            float h = cell.Height;
            var shape = s.HasValue ? new RectangleF(gantt.PositionIn(cell, s.Value), cell.Y + h * 0.2f, Math.Max(2f, gantt.PositionIn(cell, f.Value) - gantt.PositionIn(cell, s.Value)), h * 0.45f) : RectangleF.Empty;
            if (type == GanttChartItemType.Milestone && s.HasValue) shape = new RectangleF(shape.X - h * 0.3f, cell.Y + h * 0.2f, h * 0.6f, h * 0.6f);
            var bs = gantt.BaseStart(node); var bf = gantt.BaseFinish(node) ?? bs;
            var baseline = bs.HasValue && gantt.OptionsView.ShowBaselines ? new RectangleF(gantt.PositionIn(cell, bs.Value), cell.Y + h * 0.7f, Math.Max(2f, gantt.PositionIn(cell, bf.Value) - gantt.PositionIn(cell, bs.Value)), h * 0.15f) : RectangleF.Empty;
            Info = new GanttChartTaskInfo { Node = node, Type = type, ShapeBounds = shape, VisibleShapeBounds = RectangleF.Intersect(shape, cell), BaselineBounds = baseline, RowBounds = cell, StartDate = s, FinishDate = f, BaselineStartDate = bs, BaselineFinishDate = bf, Text = Convert.ToString(string.IsNullOrEmpty(gantt.ChartMappings.TextFieldName) ? "" : node.GetValue(gantt.ChartMappings.TextFieldName)) };
        }
        public TreeListNode Node { get; }
        public GraphicsCache Cache { get; }
        public GanttChartTaskInfo Info { get; }
        public DateTime? StartDate => Info.StartDate;
        public DateTime? FinishDate => Info.FinishDate;
        public TaskAppearance Appearance { get; }
        public bool Handled { get; set; }
        /// <summary>X position (chart coordinates) of a date.</summary>
        public float GetPosition(DateTime date) => gantt.PositionIn(cell, date);
        /// <summary>A task without the date has no position (NaN).</summary>
        public float GetPosition(DateTime? date) => date.HasValue ? GetPosition(date.Value) : float.NaN;
        public void DrawShape()
        {
            var r = Info.ShapeBounds; if (r.IsEmpty) return;
            // ProgressFieldName is never read in this stub, so a bar is filled in one colour with
            // no progress part; DevExpress shades the completed share of the task bar.
            var color = Appearance.Options.UseBackColor ? Appearance.BackColor : Info.Type == GanttChartItemType.SummaryTask ? Color.DimGray : Color.SteelBlue;
            using (var b = new SolidBrush(color))
            {
                if (Info.Type == GanttChartItemType.Milestone)
                    using (var p = new GraphicsPath()) { p.AddPolygon(new[] { new PointF(r.X + r.Width / 2, r.Y), new PointF(r.Right, r.Y + r.Height / 2), new PointF(r.X + r.Width / 2, r.Bottom), new PointF(r.X, r.Y + r.Height / 2) }); Cache.Graphics.FillPath(b, p); }
                else if (Info.Type == GanttChartItemType.SummaryTask)
                {
                    Cache.Graphics.FillRectangle(b, r.X, r.Y, r.Width, r.Height / 2);
                    Cache.Graphics.FillPolygon(b, new[] { new PointF(r.X, r.Y), new PointF(r.X + 5, r.Y), new PointF(r.X, r.Bottom) });
                    Cache.Graphics.FillPolygon(b, new[] { new PointF(r.Right, r.Y), new PointF(r.Right - 5, r.Y), new PointF(r.Right, r.Bottom) });
                }
                else Cache.Graphics.FillRectangle(b, r);
            }
        }
        public void DrawBaseline() => DrawBaseline(Info.BaselineBounds);
        public void DrawBaseline(RectangleF bounds)
        {
            if (bounds.IsEmpty) return;
            using (var b = new SolidBrush(Appearance.BaselineColor.IsEmpty ? Color.Gray : Appearance.BaselineColor)) Cache.Graphics.FillRectangle(b, bounds);
        }
        public void DrawRightText()
        {
            if (string.IsNullOrEmpty(Info.Text) || Info.ShapeBounds.IsEmpty) return;
            var r = Info.ShapeBounds;
            TextRenderer.DrawText(Cache.Graphics, Info.Text, Appearance.Options.UseFont ? Appearance.Font : Control.DefaultFont, new Point((int)r.Right + 4, (int)(r.Y + r.Height / 2 - 7)), Appearance.Options.UseForeColor ? Appearance.ForeColor : SystemColors.ControlText);
        }
        public void DefaultDraw() { DrawShape(); DrawBaseline(); DrawRightText(); Handled = true; }
    }
    public delegate void CustomDrawTaskEventHandler(object sender, CustomDrawTaskEventArgs e);

    /// <summary>A task node of a Gantt control.</summary>
    public class GanttControlNode : TreeListNode { public GanttControlNode(int id, TreeList owner) : base(id, owner) { } }

    public class CustomDrawTaskDependencyEventArgs : EventArgs
    {
        public CustomDrawTaskDependencyEventArgs(TreeListNode predecessor, TreeListNode successor, GraphicsCache cache) { PredecessorNode = predecessor; SuccessorNode = successor; Cache = cache; }
        public TreeListNode PredecessorNode { get; }
        public TreeListNode SuccessorNode { get; }
        public GraphicsCache Cache { get; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public bool Handled { get; set; }
    }
    public delegate void CustomDrawTaskDependencyEventHandler(object sender, CustomDrawTaskDependencyEventArgs e);
}

namespace DevExpress.XtraGantt.Chart
{
    public class GanttChartTaskInfo
    {
        public TreeListNode Node { get; set; }
        public GanttChartItemType Type { get; set; }
        public RectangleF ShapeBounds { get; set; }
        public RectangleF VisibleShapeBounds { get; set; }
        public RectangleF VisibleBounds => VisibleShapeBounds;
        public RectangleF BaselineBounds { get; set; }
        public Rectangle RowBounds { get; set; }
        public DateTime? StartDate { get; set; }
        public DateTime? FinishDate { get; set; }
        public DateTime? BaselineStartDate { get; set; }
        public DateTime? BaselineFinishDate { get; set; }
        public string Text { get; set; } = "";
    }
}

namespace DevExpress.XtraGantt.AddIn
{
    /// <summary>Date arithmetic of the timescale: start of a unit, next unit.</summary>
    public static class TimescaleMath
    {
        public static DateTime Floor(DateTime d, GanttTimescaleUnit u)
        {
            switch (u)
            {
                case GanttTimescaleUnit.Years: return new DateTime(d.Year, 1, 1);
                case GanttTimescaleUnit.HalfYears: return new DateTime(d.Year, d.Month <= 6 ? 1 : 7, 1);
                case GanttTimescaleUnit.Quarters: return new DateTime(d.Year, (d.Month - 1) / 3 * 3 + 1, 1);
                case GanttTimescaleUnit.Months: return new DateTime(d.Year, d.Month, 1);
                case GanttTimescaleUnit.Weeks: return d.Date.AddDays(-(int)d.DayOfWeek);
                case GanttTimescaleUnit.Days: return d.Date;
                case GanttTimescaleUnit.Hours: return d.Date.AddHours(d.Hour);
                case GanttTimescaleUnit.Minutes: return d.Date.AddHours(d.Hour).AddMinutes(d.Minute);
                default: return d;
            }
        }
        public static DateTime Next(DateTime d, GanttTimescaleUnit u, int n)
        {
            switch (u)
            {
                case GanttTimescaleUnit.Years: return d.AddYears(n);
                case GanttTimescaleUnit.HalfYears: return d.AddMonths(6 * n);
                case GanttTimescaleUnit.Quarters: return d.AddMonths(3 * n);
                case GanttTimescaleUnit.Months: return d.AddMonths(n);
                case GanttTimescaleUnit.Weeks: return d.AddDays(7 * n);
                case GanttTimescaleUnit.Days: return d.AddDays(n);
                case GanttTimescaleUnit.Hours: return d.AddHours(n);
                case GanttTimescaleUnit.Minutes: return d.AddMinutes(n);
                case GanttTimescaleUnit.Seconds: return d.AddSeconds(n);
                default: return d.AddMilliseconds(n);
            }
        }
    }
}

namespace DevExpress.XtraGantt.Printing
{
    /// <summary>Print options of a Gantt control: the tree list's, plus the printed date range.</summary>
    public class GanttPrintOptions : TreeListOptionsPrint { }
}
namespace DevExpress.XtraGantt.Scrolling
{
    /// <summary>The horizontal scroll bar under the timeline.</summary>
    public class GanttChartHScrollBar : HScrollBar { }
}
namespace DevExpress.XtraGantt.Options
{
    public class GanttTimeRulerOptions
    {
        internal GanttControl owner;
        GanttTimescaleUnit unit = GanttTimescaleUnit.Days;
        public GanttTimescaleUnit Unit { get => unit; set { unit = value; owner?.Invalidate(); } }
        public int Count { get; set; } = 1;
        public GanttTimescaleUnit MinUnit { get; set; } = GanttTimescaleUnit.Hours;
        public GanttTimescaleUnit MaxUnit { get; set; } = GanttTimescaleUnit.Years;
    }
    /// <summary>
    /// The thickness is stored but never used in this stub, and the only way to move the split is
    /// to set SplitterPosition from code; DevExpress draws a splitter between the task list and the
    /// chart that the user can drag.
    /// </summary>
    public class GanttSplitterOptions { public int SplitterThickness { get; set; } = 5; }
    public class GanttOptionsView : TreeListOptionsView { }

}

namespace DevExpress.XtraGantt.Services
{
    /// <summary>Maps dates to x positions across a given width for a visible date range.</summary>
    public class TimelineService
    {
        public TimelineService(DateTime start, DateTime finish) { Start = start; Finish = finish; }
        public DateTime Start { get; }
        public DateTime Finish { get; }
        public float PositionOf(DateTime d, float left, float width) => left + (float)((d - Start).TotalSeconds / Math.Max(1, (Finish - Start).TotalSeconds) * width);
    }
}

namespace DevExpress.XtraGantt.Export
{
    /// <summary>Writes a picture of the control (task list and timeline) to an image file.</summary>
    public static class GanttImageExporter
    {
        public static void Export(Control gantt, string path)
        {
            using (var bmp = new Bitmap(Math.Max(1, gantt.Width), Math.Max(1, gantt.Height)))
            {
                gantt.DrawToBitmap(bmp, new Rectangle(Point.Empty, bmp.Size));
                bmp.Save(path, path.EndsWith(".jpg", StringComparison.OrdinalIgnoreCase) ? System.Drawing.Imaging.ImageFormat.Jpeg : System.Drawing.Imaging.ImageFormat.Png);
            }
        }
    }
}

namespace DevExpress.Skins
{
    /// <summary>Names of the Gantt skin elements.</summary>
    public static class GanttControlSkins
    {
        public const string SkinTask = "Task", SkinTaskBaseline = "TaskBaseline", SkinSummaryTask = "SummaryTask", SkinMilestone = "Milestone", SkinMilestoneBaseline = "MilestoneBaseline", SkinSummaryTaskBaseline = "SummaryTaskBaseline";
    }
}
