// Stand-in for DevExpress DevExpress.XtraTreeList (TreeList: nodes with columns, bound by key/parent fields), built on DataGridView.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraTreeList.Columns;
using DevExpress.XtraTreeList.Nodes;

namespace DevExpress.XtraTreeList
{
    public enum TreeListEditorShowMode { Default, MouseDown, MouseUp, Click, MouseDownFocused, DoubleClick }
    public enum TreeListMultiSelectMode { RowSelect, CellSelect }
    public enum TreeListBestFitMode { Default, Fast, Full, VisibleCells }
    public enum ShowFilterPanelMode { Default, ShowAlways, Never }
    public enum DrawFocusRectStyle { None, CellFocus, RowFocus, RowFullFocus }
    public enum ScrollVisibility { Never, Always, Auto }
    public enum NodeCheckState { Unchecked, Checked, Indeterminate }
    public enum DefaultNodeCheckBoxStyle { Default, Check, Radio }

    public class TreeListOptionsBehavior
    {
        public bool AutoPopulateColumns { get; set; } = true;
        public bool Editable { get; set; } = true;
        public bool ReadOnly { get; set; }
        public TreeListEditorShowMode EditorShowMode { get; set; }
        public bool AllowIndeterminateCheckState { get; set; }
        public bool AllowRecursiveNodeChecking { get; set; }
        public bool PopulateServiceColumns { get; set; }
        public bool ImmediateEditor { get; set; } = true;
        public bool EnableFiltering { get; set; }
    }
    public class TreeListOptionsCustomization { public bool AllowFilter { get; set; } = true; public bool AllowSort { get; set; } = true; public bool AllowColumnResizing { get; set; } = true; public bool AllowColumnMoving { get; set; } = true; public bool AllowQuickHideColumns { get; set; } = true; public bool AllowBandMoving { get; set; } = true; }
    public class TreeListOptionsSelection { public bool MultiSelect { get; set; } public TreeListMultiSelectMode MultiSelectMode { get; set; } public bool EnableAppearanceFocusedCell { get; set; } = true; public bool EnableAppearanceFocusedRow { get; set; } = true; public bool InvertSelection { get; set; } public bool UseIndicatorForSelection { get; set; } }
    public class TreeListOptionsClipboard { public DefaultBoolean AllowCopy { get; set; } public DefaultBoolean CopyColumnHeaders { get; set; } public DefaultBoolean CopyCollapsedData { get; set; } public DevExpress.Export.PasteMode PasteMode { get; set; } public DevExpress.Export.ClipboardMode ClipboardMode { get; set; } }
    public class TreeListOptionsView
    {
        int lockCount;
        /// <summary>
        /// BeginUpdate and EndUpdate on the view options only count here and defer nothing; option
        /// changes reach the grid only when RefreshLayout next runs.
        /// </summary>
        public void BeginUpdate() => lockCount++;
        public void EndUpdate() { if (lockCount > 0) lockCount--; }
        public bool ShowIndicator { get; set; } = true;
        public bool ShowAutoFilterRow { get; set; }
        public ShowFilterPanelMode ShowFilterPanelMode { get; set; }
        public DefaultBoolean ColumnHeaderAutoHeight { get; set; }
        public bool AutoWidth { get; set; } = true;
        public DevExpress.XtraEditors.Controls.FilterButtonShowMode HeaderFilterButtonShowMode { get; set; }
        public bool ShowButtons { get; set; } = true;
        public TreeListBestFitMode BestFitMode { get; set; }
        public int BestFitMaxNodeCount { get; set; } = -1;
        public bool ShowColumns { get; set; } = true;
        public bool ShowHorzLines { get; set; } = true;
        public bool ShowVertLines { get; set; } = true;
        public bool ShowRoot { get; set; } = true;
        public bool ShowCheckBoxes { get; set; }
        public DefaultBoolean ShowTreeLines { get; set; }
        public DrawFocusRectStyle FocusRectStyle { get; set; } = DrawFocusRectStyle.CellFocus;
        public bool ShowFocusedFrame { get; set; } = true;
        public DefaultNodeCheckBoxStyle CheckBoxStyle { get; set; }
        public bool ShowBandsMode { get; set; }
        public bool ShowSummaryFooter { get; set; }
        public bool ShowBaselines { get; set; } = true;
    }
    public class TreeListOptionsPrint { public bool UsePrintStyles { get; set; } = true; public bool AutoWidth { get; set; } = true; public bool AllowCancelPrintExport { get; set; } = true; public bool ShowPrintExportProgress { get; set; } = true; public bool PrintHorzLines { get; set; } = true; public bool PrintFilledTreeIndent { get; set; } public DefaultBoolean PrintLegend { get; set; } public DateTime? ChartStartDate { get; set; } public DateTime? ChartFinishDate { get; set; } }
    public class TreeListOptionsMenu { public bool EnableColumnMenu { get; set; } = true; public bool EnableNodeMenu { get; set; } = true; public bool EnableFooterMenu { get; set; } = true; }
    /// <summary>The find panel's text box, added to the list's controls while the panel is shown.</summary>
    public class FindControl : TextBox { }
    public class TreeListOptionsFind { public bool AllowFindPanel { get; set; } = true; public bool AlwaysVisible { get; set; } }
    public class TreeListAppearances
    {
        public AppearanceObject HeaderPanel { get; } = new AppearanceObject();
        public AppearanceObject Row { get; } = new AppearanceObject();
        public AppearanceObject FocusedRow { get; } = new AppearanceObject();
        public AppearanceObject FocusedCell { get; } = new AppearanceObject();
        public AppearanceObject SelectedRow { get; } = new AppearanceObject();
        public AppearanceObject Empty { get; } = new AppearanceObject();
        public TaskAppearance Task { get; } = new TaskAppearance();
        public TaskAppearance SummaryTask { get; } = new TaskAppearance();
        public TaskAppearance Milestone { get; } = new TaskAppearance();
        public TaskAppearance Dependency { get; } = new TaskAppearance();
    }
    /// <summary>Colors of a Gantt bar kind.</summary>
    public class TaskAppearance : AppearanceObject { public Color BaselineColor { get; set; } }

    /// <summary>A tree with columns: nodes from a DataSource (KeyFieldName / ParentFieldName) or added with AppendNode.</summary>
    public class TreeList : DataGridView, DevExpress.XtraPrinting.IPrintable
    {
        object dataSource;
        internal IList list;
        PropertyDescriptorCollection props;
        internal List<TreeListNode> shown = new List<TreeListNode>();
        List<TreeListColumn> shownCols = new List<TreeListColumn>();
        TreeListNode focused;
        int updateLock, nextId;
        bool syncing;
        const int Indent = 16;

        /// <summary>
        /// The tree is a virtual-mode DataGridView: rows exist only as a count, each row index maps
        /// to an entry of shown, and cell text comes from OnCellValueNeeded. DevExpress TreeList is
        /// a control of its own, so DataGridView members are also exposed on this one.
        /// </summary>
        public TreeList()
        {
            OptionsView = CreateOptionsView();
            VirtualMode = true; AllowUserToAddRows = false; AllowUserToDeleteRows = false; AllowUserToResizeRows = false;
            BackgroundColor = SystemColors.Window; DoubleBuffered = true; SelectionMode = DataGridViewSelectionMode.FullRowSelect; RowHeadersWidth = 24;
            Nodes = new TreeListNodes(this, null);
            Columns = new TreeListColumnCollection(this);
        }
        public new TreeListColumnCollection Columns { get; }
        public TreeListNodes Nodes { get; }
        public string KeyFieldName { get; set; } = "ID";
        public string ParentFieldName { get; set; } = "ParentID";
        /// <summary>Field that holds each node's check state.</summary>
        public string CheckBoxFieldName { get; set; } = "";
        /// <summary>
        /// RootValue is not read by RefreshDataSource, which makes every item whose parent key
        /// matches no item's key a root. DevExpress roots the tree on items whose parent field
        /// equals RootValue.
        /// </summary>
        public object RootValue { get; set; } = 0;
        public new object DataSource { get => dataSource; set { dataSource = value; RefreshDataSource(); } }
        public TreeListOptionsBehavior OptionsBehavior { get; } = new TreeListOptionsBehavior();
        public TreeListOptionsCustomization OptionsCustomization { get; } = new TreeListOptionsCustomization();
        public TreeListOptionsSelection OptionsSelection { get; } = new TreeListOptionsSelection();
        public TreeListOptionsClipboard OptionsClipboard { get; } = new TreeListOptionsClipboard();
        public TreeListOptionsView OptionsView { get; }
        /// <summary>The view options a derived control (the Gantt control) keeps under its own type.</summary>
        protected virtual TreeListOptionsView CreateOptionsView() => new TreeListOptionsView();
        public TreeListOptionsPrint OptionsPrint { get; } = new TreeListOptionsPrint();
        public TreeListOptionsMenu OptionsMenu { get; } = new TreeListOptionsMenu();
        public TreeListOptionsFind OptionsFind { get; } = new TreeListOptionsFind();
        public TreeListAppearances Appearance { get; } = new TreeListAppearances();
        public TreeListAppearances AppearancePrint { get; } = new TreeListAppearances();
        public RepositoryItemCollection RepositoryItems { get; } = new RepositoryItemCollection();
        public ScrollVisibility HorzScrollVisibility { get; set; } = ScrollVisibility.Auto;
        public ScrollVisibility VertScrollVisibility { get; set; } = ScrollVisibility.Auto;
        public int FixedLineWidth { get; set; } = 2;
        public int RowHeight { get => RowTemplate.Height; set { if (value > 0) RowTemplate.Height = value; } }
        public TreeListColumn AutoFillColumn { get; set; }
        public object StateImageList { get; set; }
        public object SelectImageList { get; set; }
        public SizeF ScaleFactor { get { using (var g = CreateGraphics()) return new SizeF(g.DpiX / 96f, g.DpiY / 96f); } } // Mono lacks Control.DeviceDpi
        public TreeListColumn FocusedColumn { get => CurrentCell == null ? null : ColAt(CurrentCell.ColumnIndex); set { int i = shownCols.IndexOf(value); if (i >= 0 && CurrentCell != null) CurrentCell = this[i, CurrentCell.RowIndex]; } }
        public TreeListNode FocusedNode { get => focused; set => SetFocusedNode(value); }
        public int AllNodesCount => AllNodes().Count();
        public int VisibleNodesCount => shown.Count;
        public int TopVisibleNodeIndex { get => FirstDisplayedScrollingRowIndex < 0 ? 0 : FirstDisplayedScrollingRowIndex; set { if (value >= 0 && value < RowCount) FirstDisplayedScrollingRowIndex = value; } }
        public List<TreeListColumn> VisibleColumns => Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex).ToList();
        public bool IsFindPanelVisible { get; private set; }
        public DevExpress.XtraEditors.BaseEdit ActiveEditor => host?.Editor ?? (IsCurrentCellInEditMode ? DevExpress.XtraGrid.EditorHost.Wrap(EditingControl) : null);

        public event FocusedNodeChangedEventHandler FocusedNodeChanged;
        public event GetStateImageEventHandler GetStateImage;
        public event GetCustomNodeCellEditEventHandler CustomNodeCellEdit;
        public event CancelEventHandler ShowingEditor;
        public event EventHandler ShownEditor, HiddenEditor;
        public event PopupMenuShowingEventHandler PopupMenuShowing;
        public event RowClickEventHandler RowClick;
        public new event ColumnWidthChangedEventHandler ColumnWidthChanged;
        public new event CellValueChangedEventHandler CellValueChanged;
        public event NodeEventHandler AfterCheckNode, AfterExpand, AfterCollapse;
        public event CustomDrawNodeCellEventHandler CustomDrawNodeCell;
        public event GetNodeDisplayValueEventHandler CustomColumnDisplayText;
        public event ProgressChangedEventHandler PrintExportProgress;
        public event TreeListPaintEventHandler PaintEx;
        public event EventHandler Load;
        public StyleFormatConditions.TreeListFormatConditionCollection FormatConditions { get; } = new StyleFormatConditions.TreeListFormatConditionCollection();
        protected override void OnPaint(PaintEventArgs e) { base.OnPaint(e); PaintEx?.Invoke(this, new TreeListPaintEventArgs(e)); }
        protected override void OnHandleCreated(EventArgs e) { base.OnHandleCreated(e); Load?.Invoke(this, EventArgs.Empty); }

        /// <summary>Shown nodes as rows (indented by level) with the shown columns.</summary>
        /// <summary>The whole list (every shown row) drawn into one picture.</summary>
        public virtual Image GetPrintImage()
        {
            var old = Size;
            int h = (ColumnHeadersVisible ? ColumnHeadersHeight : 0) + shown.Count * RowTemplate.Height + 4 + SystemInformation.HorizontalScrollBarHeight;
            try
            {
                printing = true;
                Size = new Size(old.Width, Math.Max(old.Height, h));
                var b = new Bitmap(Math.Max(1, Width), Math.Max(1, Height));
                DrawToBitmap(b, new Rectangle(Point.Empty, b.Size));
                return b;
            }
            finally { Size = old; printing = false; }
        }
        internal bool printing;
        public virtual DevExpress.XtraPrinting.PrintableTable GetPrintTable()
        {
            var t = new DevExpress.XtraPrinting.PrintableTable { AutoWidth = OptionsPrint.AutoWidth };
            var cols = VisibleColumns.Where(c => c.OptionsColumn.Printable).ToList();
            foreach (var c in cols) { t.Headers.Add(c.Caption.Length > 0 ? c.Caption : c.FieldName); t.Widths.Add(Math.Max(10, c.VisibleWidth)); }
            foreach (var n in shown) t.Rows.Add(new DevExpress.XtraPrinting.PrintableRow(cols.Select((c, i) => (i == 0 ? new string(' ', 2 * n.Level) : "") + DisplayText(n, c)).ToArray()));
            return t;
        }
        public void BeginUpdate() => updateLock++;
        public void EndUpdate() { if (updateLock > 0 && --updateLock == 0) RefreshLayout(); }
        public void BeginUnboundLoad() => BeginUpdate();
        public void EndUnboundLoad() => EndUpdate();
        public void ForceInitialize() { if (!IsHandleCreated) CreateControl(); RefreshDataSource(); }
        public void ExpandAll() { foreach (var n in AllNodes()) n.expanded = true; RefreshLayout(); }
        public void CollapseAll() { foreach (var n in AllNodes()) n.expanded = false; RefreshLayout(); }
        FindControl findBox;
        string findText = "";
        /// <summary>A text box under the list; nodes whose cells (or descendants' cells) contain its text stay shown.</summary>
        public void ShowFindPanel()
        {
            if (findBox == null)
            {
                findBox = new FindControl { Dock = DockStyle.Bottom };
                findBox.TextChanged += (s, e) => { findText = findBox.Text; RefreshLayout(); };
                findBox.KeyDown += (s, e) => { if (e.KeyCode == Keys.Escape) HideFindPanel(); };
                Controls.Add(findBox);
            }
            IsFindPanelVisible = true; findBox.Focus();
        }
        public void HideFindPanel() { if (findBox != null) { Controls.Remove(findBox); findBox.Dispose(); findBox = null; } findText = ""; IsFindPanelVisible = false; RefreshLayout(); }
        /// <summary>
        /// Search compares the display text of visible columns, ignoring case in the current
        /// culture, and keeps a node when it or any descendant matches. The box is a plain TextBox
        /// docked at the bottom; the DevExpress find panel sits above the list and highlights
        /// matches.
        /// </summary>
        bool Matches(TreeListNode n) => findText.Length == 0 || VisibleColumns.Any(c => DisplayText(n, c).IndexOf(findText, StringComparison.CurrentCultureIgnoreCase) >= 0) || n.Nodes.Any(Matches);
        public void ShowEditor() { if (CurrentCell != null) BeginEdit(true); }
        public void HideEditor() { host?.Close(false); if (IsCurrentCellInEditMode) { CancelEdit(); EndEdit(); } }
        public bool PostEditor() => (host?.Post() ?? true) && (!IsCurrentCellInEditMode || CommitEdit(DataGridViewDataErrorContexts.Commit));
        public void CloseEditor() { PostEditor(); host?.Close(false); if (IsCurrentCellInEditMode) EndEdit(); }
        public void BestFitColumns() { foreach (var c in VisibleColumns) if (!c.OptionsColumn.FixedWidth) c.Width = c.GetBestWidth(); }

        internal IEnumerable<TreeListNode> AllNodes() { IEnumerable<TreeListNode> Walk(IEnumerable<TreeListNode> ns) { foreach (var n in ns) { yield return n; foreach (var c in Walk(n.Nodes)) yield return c; } } return Walk(Nodes); }
        public List<TreeListNode> GetNodeList() => AllNodes().ToList();
        public TreeListNode FindNodeByID(int id) => AllNodes().FirstOrDefault(n => n.Id == id);
        public TreeListNode FindNodeByKeyID(object key) => AllNodes().FirstOrDefault(n => Equals(n.GetValue(KeyFieldName), key));
        public TreeListNode FindNodeByFieldValue(string fieldName, object value) => AllNodes().FirstOrDefault(n => Equals(n.GetValue(fieldName), value));
        public TreeListNode GetNodeByVisibleIndex(int index) => index >= 0 && index < shown.Count ? shown[index] : null;
        public int GetVisibleIndexByNode(TreeListNode node) => shown.IndexOf(node);
        public object GetFocusedRow() => GetDataRecordByNode(focused);
        public object GetDataRecordByNode(TreeListNode node) => node?.Data;
        public object GetRow(int nodeId) => FindNodeByID(nodeId)?.Data;
        public void SetFocusedNode(TreeListNode node)
        {
            if (node == focused) return;
            for (var p = node?.ParentNode; p != null; p = p.ParentNode) if (!p.expanded) { p.expanded = true; RefreshLayout(); }
            var old = focused; focused = node;
            int i = shown.IndexOf(node);
            if (!syncing && i >= 0 && ColumnCount > 0) { syncing = true; try { CurrentCell = this[Math.Max(0, CurrentCell?.ColumnIndex ?? 0), i]; } finally { syncing = false; } }
            FocusedNodeChanged?.Invoke(this, new FocusedNodeChangedEventArgs(old, node));
        }
        /// <summary>Adds an unbound node holding the given cell values.</summary>
        public TreeListNode AppendNode(object nodeData, TreeListNode parentNode)
        {
            var n = CreateNode(nextId++); n.Data = nodeData is object[] ? null : nodeData; n.values = nodeData as object[];
            (parentNode?.Nodes ?? Nodes).AddNode(n);
            RefreshLayout();
            return n;
        }
        public TreeListNode AppendNode(object nodeData, int parentNodeId) => AppendNode(nodeData, FindNodeByID(parentNodeId));
        public void DeleteNode(TreeListNode node) { (node.ParentNode?.Nodes ?? Nodes).Remove(node); RefreshLayout(); }
        public void ClearNodes() { Nodes.Clear(); RefreshLayout(); }

        /// <summary>Rebuilds nodes from the data source: a node per item, nested under the item whose key equals its parent field.</summary>
        public virtual void RefreshDataSource()
        {
            object ds = dataSource is IListSource ls ? ls.GetList() : dataSource;
            list = ds as IList ?? (ds is IEnumerable en && !(ds is string) ? en.Cast<object>().ToList() : null);
            if (list == null) { if (dataSource != null) Nodes.Clear(); RefreshLayout(); return; }
            props = list is ITypedList tl ? tl.GetItemProperties(null) : list.Count > 0 && list[0] != null ? TypeDescriptor.GetProperties(list[0]) : null;
            if (OptionsBehavior.AutoPopulateColumns && Columns.Count == 0 && props != null)
                foreach (PropertyDescriptor p in props) if (p.IsBrowsable && p.Name != KeyFieldName && p.Name != ParentFieldName) Columns.AddVisible(p.Name).Caption = p.DisplayName;
            var expanded = new HashSet<object>(AllNodes().Where(n => n.expanded).Select(n => n.GetValue(KeyFieldName) ?? n.Id));
            Nodes.Clear(); nextId = 0;
            var keyProp = props?.Find(KeyFieldName, true); var parentProp = props?.Find(ParentFieldName, true);
            var byKey = new Dictionary<object, TreeListNode>();
            var nodes = new List<TreeListNode>();
            for (int i = 0; i < list.Count; i++)
            {
                var n = CreateNode(nextId++); n.Data = list[i]; n.ListIndex = i;
                nodes.Add(n);
                var k = keyProp?.GetValue(list[i]);
                if (k != null && !byKey.ContainsKey(k)) byKey[k] = n;
            }
            foreach (var n in nodes)
            {
                var pk = parentProp?.GetValue(n.Data);
                if (pk != null && byKey.TryGetValue(pk, out var parent) && parent != n) parent.Nodes.AddNode(n); else Nodes.AddNode(n);
                n.expanded = expanded.Contains(keyProp?.GetValue(n.Data) ?? n.Id);
            }
            RefreshLayout();
        }

        internal object GetNodeValue(TreeListNode n, TreeListColumn c) => GetNodeValue(n, c?.FieldName, c);
        internal object GetNodeValue(TreeListNode n, string field, TreeListColumn c = null)
        {
            if (n == null) return null;
            if (n.values != null) { int i = c != null ? c.AbsoluteIndex : Columns.IndexOf(Columns.ColumnByFieldName(field)); return i >= 0 && i < n.values.Length ? n.values[i] : null; }
            if (n.Data == null || field == null) return null;
            var p = (props ?? TypeDescriptor.GetProperties(n.Data)).Find(field, true);
            var v = p?.GetValue(n.Data);
            return v is DBNull ? null : v;
        }
        internal void SetNodeValue(TreeListNode n, TreeListColumn c, object value)
        {
            if (n.values != null) { int i = c.AbsoluteIndex; if (i >= n.values.Length) Array.Resize(ref n.values, i + 1); n.values[i] = value; }
            else if (n.Data != null)
            {
                var p = (props ?? TypeDescriptor.GetProperties(n.Data)).Find(c.FieldName, true);
                if (p != null && !p.IsReadOnly) { var t = Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType; p.SetValue(n.Data, value == null || t.IsInstanceOfType(value) ? value : Convert.ChangeType(value, t)); }
            }
            CellValueChanged?.Invoke(this, new CellValueChangedEventArgs(n, c, value));
            int r = shown.IndexOf(n); if (r >= 0 && r < RowCount) InvalidateRow(r);
        }
        string DisplayText(TreeListNode n, TreeListColumn c)
        {
            var v = GetNodeValue(n, c);
            var item = c.ColumnEdit;
            string text = c.Format.FormatType != FormatType.None ? c.Format.GetDisplayText(v) : item != null ? item.GetDisplayText(v) : Convert.ToString(v);
            if (CustomColumnDisplayText != null) { var e = new GetNodeDisplayValueEventArgs(c, n, text); CustomColumnDisplayText(this, e); text = Convert.ToString(e.Value); }
            return text;
        }

        internal void RefreshLayout()
        {
            if (updateLock > 0) return;
            syncing = true;
            try
            {
                shown = new List<TreeListNode>();
                void Walk(IEnumerable<TreeListNode> ns) { foreach (var n in ns) if (n.Visible && Matches(n)) { shown.Add(n); if (n.expanded || findText.Length > 0) Walk(n.Nodes); } }
                Walk(Nodes);
                var cols = VisibleColumns;
                if (!cols.SequenceEqual(shownCols))
                {
                    base.Rows.Clear(); base.Columns.Clear();
                    // Columns are never sortable here, and SortOrder is not applied, so nodes keep
                    // data-source or append order. DevExpress sorts sibling nodes by the columns'
                    // SortOrder and on header clicks.
                    foreach (var c in cols) base.Columns.Add(new DataGridViewTextBoxColumn { Tag = c, HeaderText = c.Caption.Length > 0 ? c.Caption : c.FieldName, Width = Math.Max(5, c.Width), SortMode = DataGridViewColumnSortMode.NotSortable });
                    shownCols = cols;
                    foreach (var extra in ExtraColumns()) base.Columns.Add(extra);
                    AfterColumnsBuilt();
                }
                for (int i = 0; i < cols.Count; i++) { base.Columns[i].HeaderText = cols[i].Caption.Length > 0 ? cols[i].Caption : cols[i].FieldName; base.Columns[i].ReadOnly = !cols[i].OptionsColumn.AllowEdit || cols[i].OptionsColumn.ReadOnly; }
                // Options are copied to the grid only inside RefreshLayout, so changing
                // OptionsView, OptionsBehavior or OptionsSelection later has no effect until a
                // relayout, whereas DevExpress applies option changes at once. ShowTreeLines,
                // ShowHorzLines and ShowVertLines are not read by this class.
                ReadOnly = !OptionsBehavior.Editable || OptionsBehavior.ReadOnly;
                RowHeadersVisible = OptionsView.ShowIndicator;
                ColumnHeadersVisible = OptionsView.ShowColumns;
                AutoSizeColumnsMode = OptionsView.AutoWidth ? DataGridViewAutoSizeColumnsMode.Fill : DataGridViewAutoSizeColumnsMode.None;
                MultiSelect = OptionsSelection.MultiSelect;
                SelectionMode = OptionsSelection.MultiSelect && OptionsSelection.MultiSelectMode == TreeListMultiSelectMode.CellSelect ? DataGridViewSelectionMode.CellSelect : DataGridViewSelectionMode.FullRowSelect;
                int count = base.Columns.Count == 0 ? 0 : shown.Count;
                if (RowCount != count) { if (count == 0) base.Rows.Clear(); else RowCount = count; }
                int fi = shown.IndexOf(focused);
                if (fi >= 0 && fi < RowCount && base.Columns.Count > 0) CurrentCell = this[Math.Min(base.Columns.Count - 1, Math.Max(0, CurrentCell?.ColumnIndex ?? 0)), fi];
            }
            finally { syncing = false; }
            if (!shown.Contains(focused)) SetFocusedNode(shown.FirstOrDefault());
            Invalidate();
        }
        /// <summary>What is under a point: node, column and the kind of element.</summary>
        public TreeListHitInfo CalcHitInfo(Point pt)
        {
            var t = HitTest(pt.X, pt.Y);
            // HitInfoType is only ever Cell, Column, RowIndicator or Empty here. A point on an
            // expand button reports Cell, where DevExpress reports Button.
            return new TreeListHitInfo { MousePoint = pt, Node = t.RowIndex >= 0 && t.RowIndex < shown.Count ? shown[t.RowIndex] : null, Column = t.ColumnIndex >= 0 ? ColAt(t.ColumnIndex) : null, HitInfoType = t.Type == DataGridViewHitTestType.Cell ? HitInfoType.Cell : t.Type == DataGridViewHitTestType.ColumnHeader ? HitInfoType.Column : t.Type == DataGridViewHitTestType.RowHeader ? HitInfoType.RowIndicator : HitInfoType.Empty };
        }
        /// <summary>Columns shown after the tree's own (the Gantt control's timeline).</summary>
        internal virtual IEnumerable<DataGridViewColumn> ExtraColumns() => Enumerable.Empty<DataGridViewColumn>();
        internal virtual void AfterColumnsBuilt() => AutoSizeColumnsMode = OptionsView.AutoWidth ? DataGridViewAutoSizeColumnsMode.Fill : DataGridViewAutoSizeColumnsMode.None;
        protected virtual TreeListNode CreateNode(int id) => new TreeListNode(id, this);
        internal TreeListColumn ColAt(int i) => i >= 0 && i < base.Columns.Count ? base.Columns[i].Tag as TreeListColumn : null;

        protected override void OnCellValueNeeded(DataGridViewCellValueEventArgs e)
        {
            base.OnCellValueNeeded(e);
            if (e.RowIndex < shown.Count && ColAt(e.ColumnIndex) != null) e.Value = DisplayText(shown[e.RowIndex], ColAt(e.ColumnIndex));
        }
        /// <summary>Applies the format conditions whose expression holds for the node's data.</summary>
        protected override void OnCellFormatting(DataGridViewCellFormattingEventArgs e)
        {
            base.OnCellFormatting(e);
            if (FormatConditions.Count == 0 || e.RowIndex < 0 || e.RowIndex >= shown.Count) return;
            var n = shown[e.RowIndex]; var col = ColAt(e.ColumnIndex);
            foreach (var fc in FormatConditions)
            {
                // Only Expression conditions are evaluated, against the node's Data. Comparison
                // conditions that use Value1 and Value2 are skipped, and only fore color, back
                // color and font are applied. DevExpress evaluates every condition kind.
                if (fc.Condition != DevExpress.XtraGrid.FormatConditionEnum.Expression || (!fc.ApplyToRow && fc.Column != null && fc.Column != col)) continue;
                bool hit;
                try { var v = new DevExpress.XtraPrinting.Native.ExpressionEvaluator(n.Data).Evaluate(fc.Expression); hit = v is bool b && b; } catch (FormatException) { hit = false; }
                if (!hit) continue;
                var a = fc.Appearance;
                if (a.Options.UseForeColor) e.CellStyle.ForeColor = a.ForeColor;
                if (a.Options.UseBackColor) e.CellStyle.BackColor = a.BackColor;
                if (a.Options.UseFont) e.CellStyle.Font = a.Font;
            }
        }
        protected override void OnCellValuePushed(DataGridViewCellValueEventArgs e)
        {
            base.OnCellValuePushed(e);
            if (e.RowIndex < shown.Count && ColAt(e.ColumnIndex) != null) SetNodeValue(shown[e.RowIndex], ColAt(e.ColumnIndex), e.Value);
        }
        protected override void OnDataError(bool displayErrorDialogIfNoHandler, DataGridViewDataErrorEventArgs e) { e.ThrowException = false; }
        protected override void OnCellBeginEdit(DataGridViewCellCancelEventArgs e)
        {
            base.OnCellBeginEdit(e);
            var c = new CancelEventArgs(); ShowingEditor?.Invoke(this, c);
            if (c.Cancel) { e.Cancel = true; return; }
            var col = ColAt(e.ColumnIndex);
            if (col == null || e.RowIndex >= shown.Count) return;
            var n = shown[e.RowIndex];
            var args = new GetCustomNodeCellEditEventArgs(col, n, col.ColumnEdit);
            CustomNodeCellEdit?.Invoke(this, args);
            var item = args.RepositoryItem;
            // Check and picture repository items open no hosted editor and fall back to the grid's
            // text cell, so such a column shows and edits text rather than a check box or an
            // image, unlike DevExpress. Every other item gets its editor placed over the cell by
            // InPlaceEditorHost.
            if (DevExpress.XtraGrid.InPlaceEditorHost.Handles(item))
            {
                e.Cancel = true;
                host = host ?? new DevExpress.XtraGrid.InPlaceEditorHost(this);
                host.Show(item, GetNodeValue(n, col), e.RowIndex, e.ColumnIndex, v => { if (!Equals(GetNodeValue(n, col), v)) SetNodeValue(n, col, v); }, () => HiddenEditor?.Invoke(this, EventArgs.Empty));
                ShownEditor?.Invoke(this, EventArgs.Empty);
            }
        }
        DevExpress.XtraGrid.InPlaceEditorHost host;
        protected override void OnEditingControlShowing(DataGridViewEditingControlShowingEventArgs e) { base.OnEditingControlShowing(e); ShownEditor?.Invoke(this, EventArgs.Empty); }
        protected override void OnCellEndEdit(DataGridViewCellEventArgs e) { base.OnCellEndEdit(e); HiddenEditor?.Invoke(this, EventArgs.Empty); }
        protected override void OnCurrentCellChanged(EventArgs e)
        {
            base.OnCurrentCellChanged(e);
            if (!syncing && CurrentCell != null && CurrentCell.RowIndex < shown.Count) { syncing = true; try { SetFocusedNode(shown[CurrentCell.RowIndex]); } finally { syncing = false; } }
        }
        protected override void OnColumnWidthChanged(DataGridViewColumnEventArgs e)
        {
            base.OnColumnWidthChanged(e);
            if (!syncing && e.Column.Tag is TreeListColumn c) { c.width = e.Column.Width; ColumnWidthChanged?.Invoke(this, new ColumnChangedEventArgs(c)); }
        }
        protected override void OnCellPainting(DataGridViewCellPaintingEventArgs e)
        {
            base.OnCellPainting(e);
            if (e.RowIndex < 0 || e.RowIndex >= shown.Count || e.ColumnIndex < 0) return;
            var n = shown[e.RowIndex]; var col = ColAt(e.ColumnIndex);
            if (CustomDrawNodeCell != null)
            {
                using (var cache = new GraphicsCache(e.Graphics))
                {
                    var a = new CustomDrawNodeCellEventArgs(cache, e.CellBounds, new AppearanceObject(), n, col, Convert.ToString(e.FormattedValue)) { defaultDraw = () => e.Paint(e.ClipBounds, DataGridViewPaintParts.All) };
                    CustomDrawNodeCell(this, a);
                    if (a.Handled) { e.Handled = true; return; }
                }
            }
            if (e.ColumnIndex != 0) return;
            // first column: indent, expand box and state image, then the text
            int x = e.CellBounds.X + 2 + Indent * n.Level;
            bool isSel = (e.State & DataGridViewElementStates.Selected) != 0;
            using (var bg = new SolidBrush(isSel ? e.CellStyle.SelectionBackColor : e.CellStyle.BackColor)) e.Graphics.FillRectangle(bg, e.CellBounds);
            e.Paint(e.ClipBounds, DataGridViewPaintParts.Border);
            if (n.HasChildren && OptionsView.ShowButtons)
            {
                var box = new Rectangle(x + 2, e.CellBounds.Y + e.CellBounds.Height / 2 - 4, 9, 9);
                e.Graphics.FillRectangle(Brushes.White, box); e.Graphics.DrawRectangle(SystemPens.ControlDark, box);
                e.Graphics.DrawLine(SystemPens.ControlText, box.X + 2, box.Y + 4, box.Right - 2, box.Y + 4);
                if (!n.expanded) e.Graphics.DrawLine(SystemPens.ControlText, box.X + 4, box.Y + 2, box.X + 4, box.Bottom - 2);
            }
            x += Indent;
            if (OptionsView.ShowCheckBoxes) { ControlPaint.DrawCheckBox(e.Graphics, x, e.CellBounds.Y + (e.CellBounds.Height - 13) / 2, 13, 13, n.Checked ? ButtonState.Checked : ButtonState.Normal); x += 16; }
            // State images are drawn only when a GetStateImage handler is attached and
            // StateImageList is an ImageList; DevExpress also draws each node's StateImageIndex
            // without a handler. ImageIndex, SelectImageIndex and SelectImageList are not drawn,
            // and no tree lines are drawn whatever ShowTreeLines says.
            if (GetStateImage != null && StateImageList is ImageList il)
            {
                var ge = new GetStateImageEventArgs(n, n.StateImageIndex); GetStateImage(this, ge);
                if (ge.NodeImageIndex >= 0 && ge.NodeImageIndex < il.Images.Count) { e.Graphics.DrawImage(il.Images[ge.NodeImageIndex], x, e.CellBounds.Y + (e.CellBounds.Height - il.ImageSize.Height) / 2); x += il.ImageSize.Width + 2; }
            }
            bool sel = (e.State & DataGridViewElementStates.Selected) != 0;
            TextRenderer.DrawText(e.Graphics, Convert.ToString(e.FormattedValue), e.CellStyle.Font ?? Font, new Rectangle(x, e.CellBounds.Y, Math.Max(0, e.CellBounds.Right - x), e.CellBounds.Height), sel ? e.CellStyle.SelectionForeColor : e.CellStyle.ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
            e.Handled = true;
        }
        protected override void OnCellMouseClick(DataGridViewCellMouseEventArgs e)
        {
            base.OnCellMouseClick(e);
            if (e.RowIndex < 0 || e.RowIndex >= shown.Count) return;
            var n = shown[e.RowIndex];
            if (e.ColumnIndex == 0 && n.HasChildren && e.X >= 2 + Indent * n.Level && e.X < 2 + Indent * (n.Level + 1)) n.Expanded = !n.Expanded;
            else if (e.ColumnIndex == 0 && OptionsView.ShowCheckBoxes && e.X >= 2 + Indent * (n.Level + 1) && e.X < 2 + Indent * (n.Level + 1) + 16) n.Checked = !n.Checked;
            RowClick?.Invoke(this, new RowClickEventArgs(new MouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta), n));
        }
        protected override void OnCellMouseDoubleClick(DataGridViewCellMouseEventArgs e)
        {
            base.OnCellMouseDoubleClick(e);
            if (e.RowIndex >= 0 && e.RowIndex < shown.Count && shown[e.RowIndex].HasChildren && ReadOnly) shown[e.RowIndex].Expanded = !shown[e.RowIndex].Expanded;
        }
        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (focused != null && focused.HasChildren && !IsCurrentCellInEditMode && (e.KeyCode == Keys.Left || e.KeyCode == Keys.Right) && (e.KeyCode == Keys.Right) != focused.expanded) { focused.Expanded = e.KeyCode == Keys.Right; e.Handled = true; return; }
            base.OnKeyDown(e);
        }
        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (e.Button != MouseButtons.Right || PopupMenuShowing == null) return;
            var t = HitTest(e.X, e.Y);
            var type = t.Type == DataGridViewHitTestType.ColumnHeader ? Menu.TreeListMenuType.Column : t.Type == DataGridViewHitTestType.Cell ? Menu.TreeListMenuType.Node : Menu.TreeListMenuType.User;
            var menu = new Menu.TreeListMenu(this);
            if (type == Menu.TreeListMenuType.Node && t.RowIndex >= 0 && t.RowIndex < shown.Count)
            {
                var n = shown[t.RowIndex];
                if (n.HasChildren) menu.Items.Add(new DevExpress.Utils.Menu.DXMenuItem(Localization.TreeListLocalizer.Active.GetLocalizedString(n.Expanded ? Localization.TreeListStringId.MenuNodeCollapse : Localization.TreeListStringId.MenuNodeExpand), (s, a) => n.Expanded = !n.Expanded));
            }
            var args = new PopupMenuShowingEventArgs(type, menu, e.Location, CalcHitInfo(e.Location));
            PopupMenuShowing(this, args);
            // The only built-in item is Expand or Collapse, on a node with children. Column and
            // empty-area menus start empty and show only if a handler adds items, while DevExpress
            // fills its column menu with default commands.
            if (args.Allow && args.Menu.Items.Count > 0) args.Menu.ShowPopup(this, e.Location);
        }
        internal void RaiseNodeEvent(TreeListNode n, string which)
        {
            var e = new NodeEventArgs(n);
            if (which == "check") AfterCheckNode?.Invoke(this, e); else if (which == "expand") AfterExpand?.Invoke(this, e); else AfterCollapse?.Invoke(this, e);
        }
        protected void RaisePrintExportProgress(int p) => PrintExportProgress?.Invoke(this, new ProgressChangedEventArgs(p, null));
        internal int BestWidth(TreeListColumn c, bool headerOnly)
        {
            using (var g = CreateGraphics())
            {
                float w = g.MeasureString(c.Caption.Length > 0 ? c.Caption : c.FieldName, Font).Width + 16;
                if (!headerOnly) foreach (var n in shown.Take(OptionsView.BestFitMaxNodeCount > 0 ? OptionsView.BestFitMaxNodeCount : shown.Count)) w = Math.Max(w, g.MeasureString(DisplayText(n, c), Font).Width + 10 + (c.VisibleIndex == 0 ? Indent * (n.Level + 1) : 0));
                return (int)Math.Ceiling(w);
            }
        }
    }

    public class FocusedNodeChangedEventArgs : EventArgs { public FocusedNodeChangedEventArgs(TreeListNode oldNode, TreeListNode node) { OldNode = oldNode; Node = node; } public TreeListNode OldNode { get; } public TreeListNode Node { get; } }
    public delegate void FocusedNodeChangedEventHandler(object sender, FocusedNodeChangedEventArgs e);
    public class NodeEventArgs : EventArgs { public NodeEventArgs(TreeListNode node) { Node = node; } public TreeListNode Node { get; } }
    public delegate void NodeEventHandler(object sender, NodeEventArgs e);
    public class GetStateImageEventArgs : NodeEventArgs { public GetStateImageEventArgs(TreeListNode node, int index) : base(node) { NodeImageIndex = index; } public int NodeImageIndex { get; set; } }
    public delegate void GetStateImageEventHandler(object sender, GetStateImageEventArgs e);
    public class GetCustomNodeCellEditEventArgs : NodeEventArgs { public GetCustomNodeCellEditEventArgs(TreeListColumn column, TreeListNode node, RepositoryItem item) : base(node) { Column = column; RepositoryItem = item; } public TreeListColumn Column { get; } public RepositoryItem RepositoryItem { get; set; } }
    public delegate void GetCustomNodeCellEditEventHandler(object sender, GetCustomNodeCellEditEventArgs e);
    public class GetNodeDisplayValueEventArgs : NodeEventArgs { public GetNodeDisplayValueEventArgs(TreeListColumn column, TreeListNode node, object value) : base(node) { Column = column; Value = value; } public TreeListColumn Column { get; } public object Value { get; set; } }
    public delegate void GetNodeDisplayValueEventHandler(object sender, GetNodeDisplayValueEventArgs e);
    public class CellValueChangedEventArgs : NodeEventArgs { public CellValueChangedEventArgs(TreeListNode node, TreeListColumn column, object value) : base(node) { Column = column; Value = value; } public TreeListColumn Column { get; } public object Value { get; } }
    public delegate void CellValueChangedEventHandler(object sender, CellValueChangedEventArgs e);
    public class ColumnChangedEventArgs : EventArgs { public ColumnChangedEventArgs(TreeListColumn column) { Column = column; } public TreeListColumn Column { get; } }
    public delegate void ColumnWidthChangedEventHandler(object sender, ColumnChangedEventArgs e);
    public class RowClickEventArgs : MouseEventArgs { public RowClickEventArgs(MouseEventArgs e, TreeListNode node) : base(e.Button, e.Clicks, e.X, e.Y, e.Delta) { Node = node; } public TreeListNode Node { get; } public bool Handled { get; set; } }
    public delegate void RowClickEventHandler(object sender, RowClickEventArgs e);
    public class PopupMenuShowingEventArgs : EventArgs
    {
        public PopupMenuShowingEventArgs(Menu.TreeListMenuType menuType, Menu.TreeListMenu menu, Point point, TreeListHitInfo hitInfo = null) { MenuType = menuType; Menu = menu; Point = point; HitInfo = hitInfo ?? new TreeListHitInfo(); }
        public TreeListHitInfo HitInfo { get; }
        public Menu.TreeListMenuType MenuType { get; }
        public Menu.TreeListMenu Menu { get; }
        public Point Point { get; }
        public bool Allow { get; set; } = true;
    }
    public delegate void PopupMenuShowingEventHandler(object sender, PopupMenuShowingEventArgs e);
    public enum HitInfoType { None, Cell, Column, RowIndicator, Empty, Button }
    public class TreeListHitInfo { public TreeListNode Node { get; set; } public Columns.TreeListColumn Column { get; set; } public HitInfoType HitInfoType { get; set; } public Point MousePoint { get; set; } }
    public class CustomDrawNodeCellEventArgs : DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs
    {
        public CustomDrawNodeCellEventArgs(GraphicsCache cache, Rectangle bounds, AppearanceObject appearance, TreeListNode node, TreeListColumn column, string text) : base(cache, bounds, appearance) { Node = node; Column = column; CellText = text; }
        public TreeListNode Node { get; }
        public TreeListColumn Column { get; }
        public string CellText { get; set; }
        public object CellValue => Node?.GetValue(Column);
    }
    public delegate void CustomDrawNodeCellEventHandler(object sender, CustomDrawNodeCellEventArgs e);
    public class TreeListPaintEventArgs : PaintEventArgs
    {
        public TreeListPaintEventArgs(PaintEventArgs e) : base(e.Graphics, e.ClipRectangle) { Cache = new GraphicsCache(e.Graphics); }
        public GraphicsCache Cache { get; }
        public bool Handled { get; set; }
    }
    public delegate void TreeListPaintEventHandler(object sender, TreeListPaintEventArgs e);
}

namespace DevExpress.XtraTreeList.Nodes
{
    public class TreeListNodes : Collection<TreeListNode>
    {
        readonly TreeList tree; readonly TreeListNode owner;
        internal TreeListNodes(TreeList tree, TreeListNode owner) { this.tree = tree; this.owner = owner; }
        public TreeListNode FirstNode => Count > 0 ? this[0] : null;
        public TreeListNode LastNode => Count > 0 ? this[Count - 1] : null;
        public TreeList TreeList => tree;
        public TreeListNode ParentNode => owner;
        internal void AddNode(TreeListNode n) { n.parent = owner; Items.Add(n); }
    }

    public class TreeListNode
    {
        internal TreeListNode parent;
        internal bool expanded;
        internal object[] values;
        bool isChecked;
        public TreeListNode(int id, TreeList treeList) { Id = id; TreeList = treeList; Nodes = new TreeListNodes(treeList, this); }
        public int Id { get; }
        public TreeList TreeList { get; }
        public TreeListNodes Nodes { get; }
        public TreeListNode ParentNode => parent;
        public TreeListNode RootNode { get { var n = this; while (n.parent != null) n = n.parent; return n; } }
        public bool HasChildren => Nodes.Count > 0;
        public int Level => parent == null ? 0 : parent.Level + 1;
        public object Data { get; internal set; }
        public int ListIndex { get; internal set; } = -1;
        public object Tag { get; set; }
        public bool Visible { get; set; } = true;
        public int StateImageIndex { get; set; } = -1;
        public int ImageIndex { get; set; } = -1;
        public int SelectImageIndex { get; set; } = -1;
        public bool Focused => TreeList?.FocusedNode == this;
        public void Expand() => Expanded = true;
        public void Collapse() => Expanded = false;
        /// <summary>
        /// Only AfterExpand and AfterCollapse are raised, after the relayout. No BeforeExpand or
        /// BeforeCollapse event lets a handler cancel, as it can in DevExpress.
        /// </summary>
        public bool Expanded { get => expanded; set { if (expanded == value) return; expanded = value; TreeList?.RefreshLayout(); TreeList?.RaiseNodeEvent(this, value ? "expand" : "collapse"); } }
        public bool Checked
        {
            get => TreeList != null && TreeList.CheckBoxFieldName.Length > 0 && Data != null ? Convert.ToBoolean(TreeList.GetNodeValue(this, TreeList.CheckBoxFieldName) ?? false) : isChecked;
            // Checking changes only this node and raises AfterCheckNode even when the value is
            // unchanged. AllowRecursiveNodeChecking is not applied here, whereas DevExpress then
            // updates child and parent nodes.
            set
            {
                isChecked = value;
                if (TreeList != null && TreeList.CheckBoxFieldName.Length > 0 && Data != null) { var p = TypeDescriptor.GetProperties(Data).Find(TreeList.CheckBoxFieldName, true); if (p != null && !p.IsReadOnly) p.SetValue(Data, value); }
                TreeList?.Invalidate();
                TreeList?.RaiseNodeEvent(this, "check");
            }
        }
        /// <summary>
        /// CheckState reads the stored flag, not the CheckBoxFieldName value that Checked reads,
        /// and setting Indeterminate leaves the node unchecked. DevExpress keeps a third,
        /// indeterminate state.
        /// </summary>
        public NodeCheckState CheckState { get => isChecked ? NodeCheckState.Checked : NodeCheckState.Unchecked; set => Checked = value == NodeCheckState.Checked; }
        public object this[object columnOrField] { get => GetValue(columnOrField); set => SetValue(columnOrField, value); }
        public object GetValue(object columnOrField) => columnOrField is TreeListColumn c ? TreeList.GetNodeValue(this, c) : columnOrField is int i ? TreeList.GetNodeValue(this, TreeList.Columns[i]) : TreeList.GetNodeValue(this, Convert.ToString(columnOrField));
        public string GetDisplayText(object columnOrField) => Convert.ToString(GetValue(columnOrField));
        public void SetValue(object columnOrField, object value) { var c = columnOrField as TreeListColumn ?? (columnOrField is int i ? TreeList.Columns[i] : TreeList.Columns.ColumnByFieldName(Convert.ToString(columnOrField))); if (c != null) TreeList.SetNodeValue(this, c, value); }
        public void ExpandAll() { expanded = true; foreach (var n in Nodes) n.ExpandAll(); TreeList?.RefreshLayout(); }
        public void CollapseAll() { expanded = false; foreach (var n in Nodes) n.CollapseAll(); TreeList?.RefreshLayout(); }
        public TreeListNode NextNode { get { var sib = parent?.Nodes ?? TreeList.Nodes; int i = sib.IndexOf(this); return i >= 0 && i + 1 < sib.Count ? sib[i + 1] : null; } }
        public TreeListNode PrevNode { get { var sib = parent?.Nodes ?? TreeList.Nodes; int i = sib.IndexOf(this); return i > 0 ? sib[i - 1] : null; } }
    }
}

namespace DevExpress.XtraTreeList.Columns
{
    public class TreeListOptionsColumn { public bool AllowEdit { get; set; } = true; public bool AllowFocus { get; set; } = true; public bool AllowSort { get; set; } = true; public bool AllowSize { get; set; } = true; public bool AllowMove { get; set; } = true; public bool FixedWidth { get; set; } public bool ReadOnly { get; set; } public bool ShowInCustomizationForm { get; set; } = true; public bool Printable { get; set; } = true; }

    public class TreeListColumn : Component
    {
        internal TreeList tree;
        internal int width = 75;
        bool visible;
        int visibleIndex = -1;
        public string Name { get; set; } = "";
        public string FieldName { get; set; } = "";
        public string Caption { get; set; } = "";
        public object Tag { get; set; }
        public bool Visible { get => visible; set { visible = value; if (value && visibleIndex < 0) visibleIndex = tree?.Columns.Count(c => c.visible && c != this) ?? 0; tree?.RefreshLayout(); } }
        public int VisibleIndex { get => visible ? visibleIndex : -1; set { visibleIndex = value; visible = value >= 0; tree?.RefreshLayout(); } }
        public int Width { get => width; set { width = Math.Max(MinWidth, value); if (tree != null) { int i = tree.VisibleColumns.IndexOf(this); if (i >= 0 && i < ((DataGridView)tree).Columns.Count) ((DataGridView)tree).Columns[i].Width = Math.Max(5, width); } } }
        public int MinWidth { get; set; } = 20;
        public int VisibleWidth => visible ? width : 0;
        public int AbsoluteIndex => tree?.Columns.IndexOf(this) ?? -1;
        public TreeList TreeList => tree;
        public DevExpress.XtraGrid.FixedStyle Fixed { get; set; }
        public ColumnSortOrder SortOrder { get; set; }
        public UnboundColumnType UnboundType { get; set; }
        public RepositoryItem ColumnEdit { get; set; }
        public FormatInfo Format { get; } = new FormatInfo();
        public TreeListOptionsColumn OptionsColumn { get; } = new TreeListOptionsColumn();
        public AppearanceObjectEx AppearanceCell { get; } = new AppearanceObjectEx();
        public AppearanceObjectEx AppearanceHeader { get; } = new AppearanceObjectEx();
        public int GetHeaderBestWidth() => tree?.BestWidth(this, true) ?? width;
        public int GetBestWidth() => tree?.BestWidth(this, false) ?? width;
        public void BestFit() => Width = GetBestWidth();
        public override string ToString() => Caption;
    }

    public class TreeListColumnCollection : Collection<TreeListColumn>
    {
        readonly TreeList tree;
        internal TreeListColumnCollection(TreeList tree) { this.tree = tree; }
        public TreeListColumn this[string fieldName] => ColumnByFieldName(fieldName);
        public TreeListColumn ColumnByFieldName(string fieldName) => this.FirstOrDefault(c => c.FieldName == fieldName);
        public TreeListColumn ColumnByName(string name) => this.FirstOrDefault(c => c.Name == name);
        public void AddRange(TreeListColumn[] cols) { foreach (var c in cols) Add(c); }
        public TreeListColumn AddField(string fieldName) { var c = new TreeListColumn { FieldName = fieldName, Name = "col" + fieldName, Caption = fieldName }; Add(c); return c; }
        public TreeListColumn AddVisible(string fieldName) { var c = AddField(fieldName); c.Visible = true; return c; }
        public TreeListColumn Add() { var c = new TreeListColumn(); Add(c); return c; }
        protected override void InsertItem(int index, TreeListColumn item) { item.tree = tree; base.InsertItem(index, item); tree.RefreshLayout(); }
        protected override void RemoveItem(int index) { this[index].tree = null; base.RemoveItem(index); tree.RefreshLayout(); }
        protected override void ClearItems() { base.ClearItems(); tree.RefreshLayout(); }
    }
}

namespace DevExpress.XtraTreeList.Menu
{
    public enum TreeListMenuType { User, Column, Summary, Node, AutoFilter }
    public class TreeListMenu : DevExpress.Utils.Menu.DXPopupMenu { public TreeListMenu(TreeList treeList) { TreeList = treeList; } public TreeList TreeList { get; } }
}

namespace DevExpress.XtraTreeList.Localization
{
    public enum TreeListStringId { PopupMenuExpandAll, PopupMenuCollapseAll, TreeListDragColumnText, AutoFilterWindowText, AutoFilterBlankComboboxItem, AutoFilterNonBlankComboboxItem, MenuNodeExpand, MenuNodeCollapse, MenuNodeExpandAll, MenuNodeCollapseAll, MenuColumnBestFit }
    /// <summary>Texts the tree list shows; a subclass set as Active replaces them.</summary>
    public class TreeListLocalizer
    {
        static TreeListLocalizer active = new TreeListLocalizer();
        public static TreeListLocalizer Active { get => active; set => active = value ?? new TreeListLocalizer(); }
        public virtual string GetLocalizedString(TreeListStringId id)
        {
            switch (id)
            {
                case TreeListStringId.PopupMenuExpandAll: case TreeListStringId.MenuNodeExpandAll: return "Expand All";
                case TreeListStringId.PopupMenuCollapseAll: case TreeListStringId.MenuNodeCollapseAll: return "Collapse All";
                case TreeListStringId.MenuNodeExpand: return "Expand";
                case TreeListStringId.MenuNodeCollapse: return "Collapse";
                case TreeListStringId.TreeListDragColumnText: return "Drag a column here to customize layout";
                case TreeListStringId.AutoFilterWindowText: return "Filter";
                case TreeListStringId.AutoFilterBlankComboboxItem: return "(Blanks)";
                case TreeListStringId.AutoFilterNonBlankComboboxItem: return "(Non blanks)";
                case TreeListStringId.MenuColumnBestFit: return "Best Fit";
                default: return id.ToString();
            }
        }
    }
}

namespace DevExpress.XtraTreeList.StyleFormatConditions
{
    /// <summary>A style applied to the cells (or whole node) of a column when its condition holds.</summary>
    public class StyleFormatCondition : TreeListFormatCondition { public StyleFormatCondition() { } public StyleFormatCondition(DevExpress.XtraGrid.FormatConditionEnum condition) { Condition = condition; } }
    public class TreeListFormatCondition
    {
        public TreeListFormatCondition() { }
        public DevExpress.XtraGrid.FormatConditionEnum Condition { get; set; }
        public Columns.TreeListColumn Column { get; set; }
        public string Expression { get; set; } = "";
        public object Value1 { get; set; }
        public object Value2 { get; set; }
        public bool ApplyToRow { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
    }
    public class TreeListFormatConditionCollection : Collection<TreeListFormatCondition> { }
}
