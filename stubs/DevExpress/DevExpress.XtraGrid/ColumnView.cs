// Stand-in for DevExpress DevExpress.XtraGrid.Views.Base.ColumnView: the data engine shared by grid views (row handles, sort, group, filter, unbound data, selection).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Columns;

namespace DevExpress.XtraGrid.Views.Base
{
    /// <summary>Rows of the bound list in view order: data rows have handles 0..DataRowCount-1 (sorted, filtered);
    /// group rows have negative handles -1, -2, ...</summary>
    public abstract class ColumnView : BaseView
    {
        internal IList list;
        PropertyDescriptorCollection props;
        int[] order = new int[0];              // row handle -> list index
        int[] handleOfListIndex = new int[0];  // list index -> row handle (-invalid)
        internal List<GroupRow> groups = new List<GroupRow>();
        internal List<int> display = new List<int>(); // visible index -> row handle
        internal readonly HashSet<int> selectedRows = new HashSet<int>();
        internal readonly HashSet<(int, GridColumn)> selectedCells = new HashSet<(int, GridColumn)>();
        int focusedRowHandle = GridControl.InvalidRowHandle;
        GridColumn focusedColumn;
        int selectionLock;
        bool selectionDirty;
        string findText = "";

        internal class GroupRow
        {
            public int Handle, Level, ParentHandle;
            public GridColumn Column;
            public object Value;
            public bool Expanded;
            public List<int> Children = new List<int>();
            public List<int> DataRows = new List<int>();
        }

        protected ColumnView() { Columns = new GridColumnCollection(this); OptionsView.Changed += (s, e) => LayoutChanged(); }
        public GridColumnCollection Columns { get; }
        public ColumnViewOptionsBehavior OptionsBehavior { get; } = new ColumnViewOptionsBehavior();
        public ColumnViewOptionsSelection OptionsSelection { get; } = new ColumnViewOptionsSelection();
        public ColumnViewOptionsView OptionsView { get; } = new ColumnViewOptionsView();
        public ColumnViewOptionsCustomization OptionsCustomization { get; } = new ColumnViewOptionsCustomization();
        public ColumnViewOptionsMenu OptionsMenu { get; } = new ColumnViewOptionsMenu();
        public ColumnViewOptionsClipboard OptionsClipboard { get; } = new ColumnViewOptionsClipboard();
        public ColumnViewOptionsPrint OptionsPrint { get; } = new ColumnViewOptionsPrint();
        public ColumnViewOptionsFind OptionsFind { get; } = new ColumnViewOptionsFind();
        public ColumnViewOptionsFilter OptionsFilter { get; } = new ColumnViewOptionsFilter();
        public ColumnViewOptionsNavigation OptionsNavigation { get; } = new ColumnViewOptionsNavigation();
        public ColumnViewOptionsHint OptionsHint { get; } = new ColumnViewOptionsHint();
        public ColumnViewOptionsEditForm OptionsEditForm { get; } = new ColumnViewOptionsEditForm();
        public ColumnViewOptionsLayout OptionsLayout { get; } = new ColumnViewOptionsLayout();
        public ColumnViewOptionsDetail OptionsDetail { get; } = new ColumnViewOptionsDetail();
        public GridFormatRuleCollection FormatRules { get; } = new GridFormatRuleCollection();
        DevExpress.Data.Filtering.CriteriaOperator filter;
        /// <summary>The filter: rows that do not fit it are hidden.</summary>
        public DevExpress.Data.Filtering.CriteriaOperator ActiveFilterCriteria { get => filter; set { filter = value; ColumnFilterChanged?.Invoke(this, EventArgs.Empty); RefreshData(); } }
        /// <summary>
        /// This stub evaluates only And/Or groups and binary comparisons that have a property on
        /// the left. Any other criteria, such as unary, In, Between or function operators, count as
        /// a match here, so they hide no rows. DevExpress evaluates the full criteria language.
        /// </summary>
        bool Fit(DevExpress.Data.Filtering.CriteriaOperator op, int li)
        {
            switch (op)
            {
                case null: return true;
                case DevExpress.Data.Filtering.GroupOperator g:
                    return g.OperatorType == DevExpress.Data.Filtering.GroupOperatorType.And ? g.Operands.All(o => Fit(o, li)) : g.Operands.Any(o => Fit(o, li));
                case DevExpress.Data.Filtering.BinaryOperator b when b.LeftOperand is DevExpress.Data.Filtering.OperandProperty p:
                    var col = Columns.ColumnByFieldName(p.PropertyName) ?? new GridColumn { FieldName = p.PropertyName };
                    object v = GetListSourceRowCellValue(li, col), w = (b.RightOperand as DevExpress.Data.Filtering.OperandValue)?.Value;
                    if (w is string && !(v is string)) v = GetDisplayText(li, col, v);
                    // Like is a case-insensitive "contains" test here, after the % signs are
                    // trimmed from the ends of the pattern. DevExpress applies the pattern's
                    // wildcards where they stand, so a % in the middle of a pattern has no
                    // wildcard meaning in this stub.
                    if (b.OperatorType == DevExpress.Data.Filtering.BinaryOperatorType.Like) return Convert.ToString(v).IndexOf(Convert.ToString(w).Trim('%'), StringComparison.CurrentCultureIgnoreCase) >= 0;
                    int c = CompareValues(v, w);
                    switch (b.OperatorType)
                    {
                        case DevExpress.Data.Filtering.BinaryOperatorType.Equal: return c == 0;
                        case DevExpress.Data.Filtering.BinaryOperatorType.NotEqual: return c != 0;
                        case DevExpress.Data.Filtering.BinaryOperatorType.Greater: return c > 0;
                        case DevExpress.Data.Filtering.BinaryOperatorType.Less: return c < 0;
                        case DevExpress.Data.Filtering.BinaryOperatorType.GreaterOrEqual: return c >= 0;
                        default: return c <= 0;
                    }
                default: return true;
            }
        }
        public string ActiveFilterString { get => ActiveFilterCriteria?.ToString() ?? ""; set => ActiveFilterCriteria = string.IsNullOrEmpty(value) ? null : DevExpress.Data.Filtering.CriteriaOperator.Parse(value); }
        bool filterEnabled = true;
        public bool ActiveFilterEnabled { get => filterEnabled; set { filterEnabled = value; RefreshData(); } }
        public object DataSource => GridControl?.DataSource;
        public string FindFilterText => findText;

        internal virtual GridColumn CreateColumn() => new GridColumn();
        internal virtual RepositoryItem DefaultEditFor(GridColumn c) => null;

        // ----- events -----
        public event CustomColumnDataEventHandler CustomUnboundColumnData;
        public event CustomColumnDisplayTextEventHandler CustomColumnDisplayText;
        public event CustomColumnSortEventHandler CustomColumnSort;
        public event RowFilterEventHandler CustomRowFilter;
        public event FocusedRowChangedEventHandler FocusedRowChanged;
        public event FocusedRowObjectChangedEventHandler FocusedRowObjectChanged;
        public event FocusedColumnChangedEventHandler FocusedColumnChanged;
        public event SelectionChangedEventHandler SelectionChanged;
        public event CellValueChangedEventHandler CellValueChanged, CellValueChanging;
        public event CancelEventHandler ShowingEditor;
        public event EventHandler ShownEditor, HiddenEditor, ColumnFilterChanged, StartSorting, EndSorting, DataSourceChanged, RowCountChanged, ColumnPositionChanged;
        public event BaseContainerValidateEditorEventHandler ValidatingEditor;
        public event InvalidValueExceptionEventHandler InvalidValueException;
        public event RowObjectEventHandler RowUpdated;
        public event InitNewRowEventHandler InitNewRow;
        public event RowDeletedEventHandler RowDeleted;
        public event ColumnEventHandler ColumnWidthChanged;

        // ----- data -----
        protected override void OnGridChanged() => OnDataSourceChanged();
        internal void OnDataSourceChanged()
        {
            object ds = GridControl?.DataSource;
            if (ds is IListSource ls) ds = ls.GetList();
            if (ds is DataSet set && set.Tables.Count > 0) ds = set.Tables[string.IsNullOrEmpty(GridControl.DataMember) ? set.Tables[0].TableName : GridControl.DataMember].DefaultView;
            list = ds as IList ?? (ds is IEnumerable en && !(ds is string) ? en.Cast<object>().ToList() : null);
            props = list is ITypedList tl ? tl.GetItemProperties(null) : list != null && list.Count > 0 && list[0] != null && !(list is UnboundSource) ? TypeDescriptor.GetProperties(list[0]) : ElementProps(list);
            if (OptionsBehavior.AutoPopulateColumns && Columns.Count == 0 && props != null && !(list is UnboundSource))
            {
                BeginUpdate();
                foreach (PropertyDescriptor p in props) if (p.IsBrowsable) Columns.AddVisible(p.Name).Caption = p.DisplayName;
                CancelUpdate();
            }
            DataSourceChanged?.Invoke(this, EventArgs.Empty);
            RefreshData();
        }
        static PropertyDescriptorCollection ElementProps(IList l)
        {
            if (l == null || l is UnboundSource) return null;
            var t = l.GetType().GetInterfaces().FirstOrDefault(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(IList<>))?.GetGenericArguments()[0];
            return t == null ? null : TypeDescriptor.GetProperties(t);
        }
        internal Type FieldType(GridColumn c)
        {
            var p = props?.Find(c.FieldName, false);
            if (p != null && c.UnboundType == UnboundColumnType.Bound) return p.PropertyType;
            switch (c.UnboundType)
            {
                case UnboundColumnType.Integer: return typeof(int);
                case UnboundColumnType.Decimal: return typeof(decimal);
                case UnboundColumnType.DateTime: return typeof(DateTime);
                case UnboundColumnType.String: return typeof(string);
                case UnboundColumnType.Boolean: return typeof(bool);
                default: return typeof(object);
            }
        }
        bool IsUnbound(GridColumn c) => c.UnboundType != UnboundColumnType.Bound || props?.Find(c.FieldName, false) == null;
        public int RowCount => display.Count;
        public int DataRowCount => order.Length;
        public int RecordCount => list?.Count ?? 0;

        /// <summary>Value of a field for a row of the bound list; unbound columns ask CustomUnboundColumnData.</summary>
        public object GetListSourceRowCellValue(int listSourceRowIndex, GridColumn column)
        {
            if (column == null || list == null || listSourceRowIndex < 0 || listSourceRowIndex >= list.Count) return null;
            if (IsUnbound(column))
            {
                var e = new CustomColumnDataEventArgs(column, listSourceRowIndex, null, true) { Row = list[listSourceRowIndex] };
                CustomUnboundColumnData?.Invoke(this, e);
                return e.Value;
            }
            var v = props.Find(column.FieldName, false).GetValue(list[listSourceRowIndex]);
            return v is DBNull ? null : v;
        }
        public object GetListSourceRowCellValue(int listSourceRowIndex, string fieldName) => GetListSourceRowCellValue(listSourceRowIndex, Columns.ColumnByFieldName(fieldName) ?? new GridColumn { FieldName = fieldName });
        public object GetRow(int rowHandle) { int i = GetDataSourceRowIndex(rowHandle); return i >= 0 && list != null ? list[i] : null; }
        public object GetFocusedRow() => GetRow(FocusedRowHandle);
        public object FocusedRowObject => GetFocusedRow();
        public object GetRowCellValue(int rowHandle, GridColumn column)
        {
            if (IsGroupRow(rowHandle)) { var g = Group(rowHandle); return g != null && g.Column == column ? g.Value : null; }
            return GetListSourceRowCellValue(GetDataSourceRowIndex(rowHandle), column);
        }
        public object GetRowCellValue(int rowHandle, string fieldName) => GetRowCellValue(rowHandle, Columns.ColumnByFieldName(fieldName) ?? new GridColumn { FieldName = fieldName });
        public object GetFocusedRowCellValue(GridColumn column) => GetRowCellValue(FocusedRowHandle, column);
        public object GetFocusedRowCellValue(string fieldName) => GetRowCellValue(FocusedRowHandle, fieldName);
        public object GetFocusedValue() => FocusedColumn == null ? null : GetFocusedRowCellValue(FocusedColumn);
        public object EditingValue { get => GridControl?.EditingValue(); set => GridControl?.SetEditingValue(value); }

        /// <summary>Writes a value: to the bound field, or through CustomUnboundColumnData (IsSetData) for unbound columns.</summary>
        public void SetRowCellValue(int rowHandle, GridColumn column, object value)
        {
            int li = GetDataSourceRowIndex(rowHandle);
            if (column == null || li < 0) return;
            CellValueChanging?.Invoke(this, new CellValueChangedEventArgs(rowHandle, column, value));
            if (IsUnbound(column)) CustomUnboundColumnData?.Invoke(this, new CustomColumnDataEventArgs(column, li, value, false) { Row = list[li] });
            else
            {
                var p = props.Find(column.FieldName, false);
                if (p.IsReadOnly) return;
                object v = value;
                var t = Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType;
                if (v != null && !(v is DBNull) && !t.IsInstanceOfType(v)) v = Convert.ChangeType(v is string s && t != typeof(string) && string.IsNullOrEmpty(s) ? null : v, t, CultureInfo.CurrentCulture);
                if (v == null && list[li] is DataRowView) v = DBNull.Value;
                p.SetValue(list[li], v);
                // Each cell write to a DataRowView is ended at once, so a row never stays in edit
                // mode between cells. DevExpress keeps a row's edits pending until the row is
                // posted or cancelled. As a result, the stub's CancelUpdateCurrentRow cannot undo
                // values already written here.
                if (list[li] is DataRowView drv) drv.EndEdit();
            }
            CellValueChanged?.Invoke(this, new CellValueChangedEventArgs(rowHandle, column, value));
            RowUpdated?.Invoke(this, new RowObjectEventArgs(rowHandle, GetRow(rowHandle)));
            GridControl?.InvalidateRowHandle(rowHandle);
        }
        public void SetRowCellValue(int rowHandle, string fieldName, object value) => SetRowCellValue(rowHandle, Columns.ColumnByFieldName(fieldName), value);
        public void SetFocusedRowCellValue(GridColumn column, object value) => SetRowCellValue(FocusedRowHandle, column, value);
        public void SetFocusedRowCellValue(string fieldName, object value) => SetRowCellValue(FocusedRowHandle, fieldName, value);
        public void SetFocusedValue(object value) { if (FocusedColumn != null) SetFocusedRowCellValue(FocusedColumn, value); }

        /// <summary>Text shown in a cell: the column's display format, then CustomColumnDisplayText.</summary>
        public string GetRowCellDisplayText(int rowHandle, GridColumn column) => GetDisplayText(GetDataSourceRowIndex(rowHandle), column, GetRowCellValue(rowHandle, column), IsGroupRow(rowHandle));
        public string GetRowCellDisplayText(int rowHandle, string fieldName) => GetRowCellDisplayText(rowHandle, Columns.ColumnByFieldName(fieldName));
        public string GetFocusedDisplayText() => FocusedColumn == null ? "" : GetRowCellDisplayText(FocusedRowHandle, FocusedColumn);
        internal string GetDisplayText(int listIndex, GridColumn column, object value, bool forGroup = false)
        {
            if (column == null) return "";
            string text;
            if (value is double d && (double.IsNaN(d))) text = "";
            else if (value is Image) text = "";
            else text = column.DisplayFormat.FormatType != FormatType.None && !string.IsNullOrEmpty(column.DisplayFormat.FormatString) ? column.DisplayFormat.GetDisplayText(value) : RepositoryDisplay(column, value);
            if (CustomColumnDisplayText != null)
            {
                var e = new CustomColumnDisplayTextEventArgs(column, listIndex, value, text, forGroup);
                CustomColumnDisplayText(this, e);
                text = e.DisplayText;
            }
            return text ?? "";
        }
        static string RepositoryDisplay(GridColumn column, object value)
        {
            var edit = column.ColumnEdit;
            if (edit != null) { try { return edit.GetDisplayText(value); } catch (Exception) { } }
            return value == null || value is DBNull ? "" : value is IFormattable f ? f.ToString(null, CultureInfo.CurrentCulture) : value.ToString();
        }

        // ----- row handles -----
        public override int GetDataSourceRowIndex(int rowHandle) => rowHandle >= 0 && rowHandle < order.Length ? order[rowHandle] : -1;
        public int GetFocusedDataSourceRowIndex() => GetDataSourceRowIndex(FocusedRowHandle);
        public int GetRowHandle(int dataSourceIndex) => dataSourceIndex >= 0 && dataSourceIndex < handleOfListIndex.Length ? handleOfListIndex[dataSourceIndex] : GridControl.InvalidRowHandle;
        public bool IsDataRow(int rowHandle) => rowHandle >= 0 && rowHandle < order.Length;
        public bool IsGroupRow(int rowHandle) => rowHandle < 0 && rowHandle != GridControl.InvalidRowHandle && -rowHandle - 1 < groups.Count;
        public bool IsNewItemRow(int rowHandle) => rowHandle == GridControl.NewItemRowHandle;
        public bool IsValidRowHandle(int rowHandle) => IsDataRow(rowHandle) || IsGroupRow(rowHandle);
        public int GetVisibleIndex(int rowHandle) => rowHandle == GridControl.NewItemRowHandle && (GridControl?.NewRowShown ?? false) ? display.Count : display.IndexOf(rowHandle);
        public int GetVisibleRowHandle(int visibleIndex) => visibleIndex >= 0 && visibleIndex < display.Count ? display[visibleIndex] : visibleIndex == display.Count && (GridControl?.NewRowShown ?? false) ? GridControl.NewItemRowHandle : GridControl.InvalidRowHandle;
        public int GetNextVisibleRow(int visibleIndex) => visibleIndex + 1 < display.Count ? visibleIndex + 1 : -1;
        internal GroupRow Group(int handle) => IsGroupRow(handle) ? groups[-handle - 1] : null;

        /// <summary>Rebuilds the row order: filter (CustomRowFilter, find text), sort (grouped columns first), groups.</summary>
        public override void RefreshData()
        {
            int oldCount = display.Count;
            int focusedList = GetDataSourceRowIndex(focusedRowHandle);
            int n = list?.Count ?? 0;
            var rows = new List<int>(n);
            var shown = Columns.Where(c => c.Visible).ToList();
            for (int i = 0; i < n; i++)
            {
                bool visible = true;
                if (CustomRowFilter != null) { var e = new RowFilterEventArgs(i) { Visible = true }; CustomRowFilter(this, e); if (e.Handled) visible = e.Visible; }
                if (visible && ActiveFilterEnabled && filter != null) visible = Fit(filter, i);
                // The find text is matched here as one case-insensitive substring of each shown
                // column's display text. The DevExpress find panel splits the search text into
                // separate words before matching.
                if (visible && findText.Length > 0) visible = shown.Any(c => GetDisplayText(i, c, GetListSourceRowCellValue(i, c)).IndexOf(findText, StringComparison.CurrentCultureIgnoreCase) >= 0);
                if (visible) rows.Add(i);
            }
            var grouped = Columns.Where(c => c.GroupIndex >= 0).OrderBy(c => c.GroupIndex).ToList();
            var sorted = grouped.Concat(Columns.Where(c => c.SortOrder != ColumnSortOrder.None && c.GroupIndex < 0).OrderBy(c => c.SortIndex)).ToList();
            if (sorted.Count > 0)
            {
                StartSorting?.Invoke(this, EventArgs.Empty);
                var cache = new Dictionary<(int, GridColumn), object>();
                object Val(int li, GridColumn c) { if (!cache.TryGetValue((li, c), out var v)) cache[(li, c)] = v = c.SortMode == ColumnSortMode.DisplayText ? GetDisplayText(li, c, GetListSourceRowCellValue(li, c)) : GetListSourceRowCellValue(li, c); return v; }
                var arr = rows.ToArray();
                var keys = Enumerable.Range(0, arr.Length).ToArray();
                Comparison<int> cmp = (a, b) =>
                {
                    foreach (var c in sorted)
                    {
                        int r;
                        object va = Val(a, c), vb = Val(b, c);
                        var dir = c.SortOrder == ColumnSortOrder.None ? ColumnSortOrder.Ascending : c.SortOrder;
                        if (c.SortMode == ColumnSortMode.Custom && CustomColumnSort != null)
                        {
                            var e = new CustomColumnSortEventArgs(c, a, b, va, vb, dir);
                            CustomColumnSort(this, e);
                            r = e.Handled ? e.Result : CompareValues(va, vb);
                        }
                        else r = CompareValues(va, vb);
                        if (dir == ColumnSortOrder.Descending) r = -r;
                        if (r != 0) return r;
                    }
                    return a.CompareTo(b);
                };
                var lst = arr.ToList(); lst.Sort(cmp); rows = lst;
                EndSorting?.Invoke(this, EventArgs.Empty);
            }
            order = rows.ToArray();
            handleOfListIndex = Enumerable.Repeat(GridControl.InvalidRowHandle, n).ToArray();
            for (int h = 0; h < order.Length; h++) handleOfListIndex[order[h]] = h;
            BuildGroups(grouped);
            int newFocus = focusedList >= 0 && focusedList < n ? handleOfListIndex[focusedList] : GridControl.InvalidRowHandle;
            if (!IsValidRowHandle(newFocus)) newFocus = display.Count > 0 ? display[0] : GridControl.InvalidRowHandle;
            selectedRows.RemoveWhere(h => !IsValidRowHandle(h));
            selectedCells.RemoveWhere(h => !IsValidRowHandle(h.Item1));
            LayoutChanged();
            SetFocusedRowHandleCore(newFocus, false);
            if (oldCount != display.Count) RowCountChanged?.Invoke(this, EventArgs.Empty);
        }

        void BuildGroups(List<GridColumn> grouped)
        {
            var old = groups.ToDictionary(g => GroupKey(g), g => g.Expanded);
            groups = new List<GroupRow>();
            display = new List<int>();
            if (grouped.Count == 0) { display.AddRange(Enumerable.Range(0, order.Length)); return; }
            List<int> Build(IEnumerable<int> handles, int level, int parent)
            {
                var result = new List<int>();
                if (level >= grouped.Count) { result.AddRange(handles); return result; }
                var col = grouped[level];
                foreach (var grp in handles.GroupBy(h => GetListSourceRowCellValue(order[h], col) ?? DBNull.Value))
                {
                    var g = new GroupRow { Handle = -(groups.Count + 1), Level = level, Column = col, Value = grp.Key is DBNull ? null : grp.Key, ParentHandle = parent, DataRows = grp.ToList() };
                    groups.Add(g);
                    g.Expanded = old.TryGetValue(GroupKey(g), out var ex) ? ex : OptionsBehavior.AutoExpandAllGroups;
                    g.Children = Build(grp, level + 1, g.Handle);
                    result.Add(g.Handle);
                }
                return result;
            }
            var top = Build(Enumerable.Range(0, order.Length), 0, 0);
            void Show(IEnumerable<int> hs) { foreach (var h in hs) { display.Add(h); var g = Group(h); if (g != null && g.Expanded) Show(g.Children); } }
            Show(top);
            topGroups = top;
        }
        List<int> topGroups = new List<int>();
        string GroupKey(GroupRow g) { var parts = new List<string>(); for (var x = g; x != null; x = x.ParentHandle < 0 ? groups.ElementAtOrDefault(-x.ParentHandle - 1) : null) parts.Add(x.Column.FieldName + "=" + x.Value); return string.Join("|", parts); }

        internal static int CompareValues(object a, object b)
        {
            if (a is DBNull) a = null; if (b is DBNull) b = null;
            if (a == null || b == null) return a == null ? (b == null ? 0 : -1) : 1;
            if (a is IComparable ca && a.GetType() == b.GetType()) return ca.CompareTo(b);
            try { if (a is IConvertible && b is IConvertible && !(a is string) && !(b is string)) return Convert.ToDouble(a).CompareTo(Convert.ToDouble(b)); } catch (Exception) { }
            return string.Compare(a.ToString(), b.ToString(), StringComparison.CurrentCulture);
        }

        public int GetChildRowCount(int groupRowHandle) => Group(groupRowHandle)?.Children.Count ?? 0;
        public int GetChildRowHandle(int groupRowHandle, int childIndex) { var g = Group(groupRowHandle); return g != null && childIndex >= 0 && childIndex < g.Children.Count ? g.Children[childIndex] : GridControl.InvalidRowHandle; }
        public int GetParentRowHandle(int rowHandle)
        {
            if (IsGroupRow(rowHandle)) { var p = Group(rowHandle).ParentHandle; return p < 0 ? p : GridControl.InvalidRowHandle; }
            var g = groups.LastOrDefault(x => x.Children.Contains(rowHandle));
            return g?.Handle ?? GridControl.InvalidRowHandle;
        }
        public int GetRowLevel(int rowHandle) => IsGroupRow(rowHandle) ? Group(rowHandle).Level : groups.Count(g => g.DataRows.Contains(rowHandle));
        public bool GetRowExpanded(int rowHandle) => Group(rowHandle)?.Expanded ?? false;
        public void SetRowExpanded(int rowHandle, bool expanded) => SetRowExpanded(rowHandle, expanded, false);
        public virtual void SetRowExpanded(int rowHandle, bool expanded, bool recursive)
        {
            var g = Group(rowHandle);
            if (g == null) return;
            g.Expanded = expanded;
            if (recursive) foreach (var c in g.Children) SetRowExpanded(c, expanded, true);
            RebuildDisplay();
        }
        internal void RebuildDisplay()
        {
            if (groups.Count == 0) return;
            display = new List<int>();
            void Show(IEnumerable<int> hs) { foreach (var h in hs) { display.Add(h); var g = Group(h); if (g != null && g.Expanded) Show(g.Children); } }
            Show(topGroups);
            LayoutChanged();
            RowCountChanged?.Invoke(this, EventArgs.Empty);
        }
        public void ExpandAllGroups() { foreach (var g in groups) g.Expanded = true; RebuildDisplay(); }
        public void CollapseAllGroups() { foreach (var g in groups) g.Expanded = false; RebuildDisplay(); }
        public int GroupCount => Columns.Count(c => c.GroupIndex >= 0);
        public IList<GridColumn> GroupedColumns => Columns.Where(c => c.GroupIndex >= 0).OrderBy(c => c.GroupIndex).ToList();
        public IList<GridColumn> SortedColumns => Columns.Where(c => c.SortOrder != ColumnSortOrder.None).OrderBy(c => c.SortIndex).ToList();
        public void ClearSorting() { BeginUpdate(); foreach (var c in Columns) { if (c.GroupIndex < 0) c.SortOrder = ColumnSortOrder.None; } EndUpdate(); RefreshData(); }
        public void ClearGrouping() { BeginUpdate(); foreach (var c in Columns) c.GroupIndex = -1; EndUpdate(); RefreshData(); }
        public void BeginSort() => BeginUpdate();
        public void EndSort() { EndUpdate(); RefreshData(); }
        internal void OnSortChanged() { if (!Locked) RefreshData(); }
        internal void OnColumnsChanged() { if (!Locked) LayoutChanged(); }
        public override void EndUpdate() { base.EndUpdate(); if (!Locked) RefreshData(); }
        public override void EndInit() { base.EndInit(); if (!Locked) RefreshData(); }

        /// <summary>Shown columns in their visible order.</summary>
        public GridColumnReadOnlyCollection VisibleColumns => new GridColumnReadOnlyCollection(DisplayColumns().ToList());
        internal virtual IEnumerable<GridColumn> DisplayColumns() => Columns.Where(c => c.Visible && (c.GroupIndex < 0 || OptionsView.ShowGroupedColumns)).OrderBy(c => c.Fixed == FixedStyle.Left ? 0 : c.Fixed == FixedStyle.Right ? 2 : 1).ThenBy(c => c.RawVisibleIndex).ThenBy(c => c.AbsoluteIndex);
        public GridColumn GetVisibleColumn(int index) { var v = VisibleColumns; return index >= 0 && index < v.Count ? v[index] : null; }

        // ----- focus -----
        public int FocusedRowHandle { get => focusedRowHandle; set => SetFocusedRowHandleCore(value, true); }
        internal void SetFocusedRowHandleCore(int value, bool moveGrid)
        {
            bool newRow = value == GridControl.NewItemRowHandle && (GridControl?.NewRowShown ?? false);
            if (!IsValidRowHandle(value) && value != GridControl.InvalidRowHandle && !newRow) value = display.Count > 0 ? (value < 0 ? display[0] : display[display.Count - 1]) : GridControl.InvalidRowHandle;
            if (moveGrid && IsValidRowHandle(value) && !display.Contains(value))
            {
                foreach (var g in groups.Where(x => x.DataRows.Contains(value) || x.Children.Contains(value))) g.Expanded = true;
                RebuildDisplay();
            }
            if (value == focusedRowHandle) { if (moveGrid) GridControl?.SyncCurrentCell(); return; }
            int prev = focusedRowHandle;
            focusedRowHandle = value;
            if (!OptionsSelection.MultiSelect) { selectedRows.Clear(); if (IsValidRowHandle(value)) selectedRows.Add(value); }
            if (moveGrid) GridControl?.SyncCurrentCell();
            FocusedRowChanged?.Invoke(this, new FocusedRowChangedEventArgs(prev, value));
            // A focused group row stands for its first data row's object.
            FocusedRowObjectChanged?.Invoke(this, new FocusedRowObjectChangedEventArgs(value, GetRow(IsGroupRow(value) && Group(value).DataRows.Count > 0 ? Group(value).DataRows[0] : value)));
        }
        public GridColumn FocusedColumn
        {
            get => focusedColumn;
            set
            {
                if (focusedColumn == value) return;
                var prev = focusedColumn; focusedColumn = value;
                GridControl?.SyncCurrentCell();
                FocusedColumnChanged?.Invoke(this, new FocusedColumnChangedEventArgs(prev, value));
            }
        }
        internal void SetFocusedColumnCore(GridColumn c) { if (c != focusedColumn) { var prev = focusedColumn; focusedColumn = c; FocusedColumnChanged?.Invoke(this, new FocusedColumnChangedEventArgs(prev, c)); } }
        public int TopRowIndex { get => GridControl?.FirstDisplayedRowIndex() ?? 0; set => GridControl?.SetFirstDisplayedRow(value); }
        public void MakeRowVisible(int rowHandle) => GridControl?.MakeVisible(GetVisibleIndex(rowHandle));
        public void MakeRowVisible(int rowHandle, bool invalidate) => MakeRowVisible(rowHandle);
        public void MoveFirst() => FocusedRowHandle = GetVisibleRowHandle(0);
        public void MoveLast() => FocusedRowHandle = GetVisibleRowHandle(RowCount - 1);
        public void MoveNext() => FocusedRowHandle = GetVisibleRowHandle(Math.Min(RowCount - 1, GetVisibleIndex(FocusedRowHandle) + 1));
        public void MovePrev() => FocusedRowHandle = GetVisibleRowHandle(Math.Max(0, GetVisibleIndex(FocusedRowHandle) - 1));
        public void FocusInvalidRow() => SetFocusedRowHandleCore(GridControl.InvalidRowHandle, true);

        // ----- selection -----
        bool CellMode => OptionsSelection.MultiSelect && OptionsSelection.MultiSelectMode == Views.Grid.GridMultiSelectMode.CellSelect;
        public int SelectedRowsCount => GetSelectedRows().Length;
        public int[] GetSelectedRows()
        {
            if (!OptionsSelection.MultiSelect) return IsValidRowHandle(focusedRowHandle) ? new[] { focusedRowHandle } : new int[0];
            var set = CellMode ? selectedCells.Select(c => c.Item1).Distinct() : selectedRows;
            return set.OrderBy(h => GetVisibleIndex(h) < 0 ? int.MaxValue : GetVisibleIndex(h)).ToArray();
        }
        public GridColumn[] GetSelectedCells(int rowHandle) => CellMode ? VisibleColumns.Where(c => selectedCells.Contains((rowHandle, c))).ToArray() : (IsRowSelected(rowHandle) ? VisibleColumns.ToArray() : new GridColumn[0]);
        public Views.Grid.GridCell[] GetSelectedCells() => GetSelectedRows().SelectMany(h => GetSelectedCells(h).Select(c => new Views.Grid.GridCell(h, c))).ToArray();
        public bool IsRowSelected(int rowHandle) => CellMode ? selectedCells.Any(c => c.Item1 == rowHandle) : OptionsSelection.MultiSelect ? selectedRows.Contains(rowHandle) : rowHandle == focusedRowHandle;
        public bool IsCellSelected(int rowHandle, GridColumn column) => CellMode ? selectedCells.Contains((rowHandle, column)) : IsRowSelected(rowHandle);
        public void SelectRow(int rowHandle) { if (!IsValidRowHandle(rowHandle)) return; if (CellMode) foreach (var c in VisibleColumns) selectedCells.Add((rowHandle, c)); else selectedRows.Add(rowHandle); SelectionDone(CollectionChangeAction.Add, rowHandle); }
        public void UnselectRow(int rowHandle) { selectedRows.Remove(rowHandle); selectedCells.RemoveWhere(c => c.Item1 == rowHandle); SelectionDone(CollectionChangeAction.Remove, rowHandle); }
        public void SelectRows(int startRowHandle, int endRowHandle)
        {
            int a = GetVisibleIndex(startRowHandle), b = GetVisibleIndex(endRowHandle);
            if (a < 0 || b < 0) return;
            BeginSelection();
            for (int i = Math.Min(a, b); i <= Math.Max(a, b); i++) SelectRow(display[i]);
            EndSelection();
        }
        public void SelectRange(int startRowHandle, int endRowHandle) => SelectRows(startRowHandle, endRowHandle);
        public void SelectCell(int rowHandle, GridColumn column) { if (CellMode) { selectedCells.Add((rowHandle, column)); SelectionDone(CollectionChangeAction.Add, rowHandle); } else SelectRow(rowHandle); }
        public void UnselectCell(int rowHandle, GridColumn column) { selectedCells.Remove((rowHandle, column)); SelectionDone(CollectionChangeAction.Remove, rowHandle); }
        public void SelectCells(int startRowHandle, GridColumn startColumn, int endRowHandle, GridColumn endColumn)
        {
            var cols = VisibleColumns.ToList();
            int c1 = cols.IndexOf(startColumn), c2 = cols.IndexOf(endColumn), r1 = GetVisibleIndex(startRowHandle), r2 = GetVisibleIndex(endRowHandle);
            if (c1 < 0 || c2 < 0 || r1 < 0 || r2 < 0) return;
            BeginSelection();
            for (int r = Math.Min(r1, r2); r <= Math.Max(r1, r2); r++) for (int c = Math.Min(c1, c2); c <= Math.Max(c1, c2); c++) SelectCell(display[r], cols[c]);
            EndSelection();
        }
        public void SelectAll()
        {
            if (!OptionsSelection.MultiSelect) return;
            BeginSelection();
            foreach (var h in display) SelectRow(h);
            EndSelection();
        }
        public void ClearSelection() { selectedRows.Clear(); selectedCells.Clear(); SelectionDone(CollectionChangeAction.Refresh, GridControl.InvalidRowHandle); }
        public void BeginSelection() => selectionLock++;
        public void EndSelection() { if (selectionLock > 0 && --selectionLock == 0 && selectionDirty) { selectionDirty = false; SelectionDone(CollectionChangeAction.Refresh, GridControl.InvalidRowHandle); } }
        public void CancelSelection() { if (selectionLock > 0) selectionLock--; selectionDirty = false; }
        internal void SelectionDone(CollectionChangeAction action, int rowHandle)
        {
            if (selectionLock > 0) { selectionDirty = true; return; }
            GridControl?.SyncSelectionToGrid();
            SelectionChanged?.Invoke(this, new SelectionChangedEventArgs(action, rowHandle));
        }
        internal void SetSelectionFromGrid(IEnumerable<(int, GridColumn)> cells)
        {
            selectedRows.Clear(); selectedCells.Clear();
            foreach (var c in cells) { if (CellMode) selectedCells.Add(c); else selectedRows.Add(c.Item1); }
            SelectionChanged?.Invoke(this, new SelectionChangedEventArgs(CollectionChangeAction.Refresh, GridControl.InvalidRowHandle));
        }

        // ----- editing -----
        public bool IsEditing => GridControl?.EditorShown ?? false;
        /// <summary>
        /// This is true whenever the grid reports an editor as shown, whether or not that editor
        /// holds the keyboard focus. DevExpress answers by the editor's focus.
        /// </summary>
        public bool IsEditorFocused => IsEditing;
        public DevExpress.XtraEditors.BaseEdit ActiveEditor => GridControl?.ActiveEditorWrapper();
        public void ShowEditor() => GridControl?.BeginEditCell();
        public void HideEditor() => GridControl?.CancelEditCell();
        public bool PostEditor() => GridControl?.CommitEditCell() ?? true;
        public void CloseEditor() { PostEditor(); GridControl?.EndEditCell(); }
        public void ShowEditorByMouse() => ShowEditor();
        public void RefreshEditor(bool updateEditorValue) => GridControl?.RefreshEditor();
        public bool UpdateCurrentRow() => PostEditor();
        /// <summary>Drops the current row's edits; the new item row adds no list row before a value is pushed, so closing its editor drops it.</summary>
        public void CancelUpdateCurrentRow() => HideEditor();
        internal bool RaiseShowingEditor() { var e = new CancelEventArgs(); ShowingEditor?.Invoke(this, e); return !e.Cancel; }
        internal void RaiseShownEditor() => ShownEditor?.Invoke(this, EventArgs.Empty);
        internal void RaiseHiddenEditor() => HiddenEditor?.Invoke(this, EventArgs.Empty);
        internal bool RaiseValidatingEditor(ref object value, out string error)
        {
            var e = new BaseContainerValidateEditorEventArgs(value);
            ValidatingEditor?.Invoke(this, e);
            value = e.Value; error = e.ErrorText;
            if (!e.Valid) { var ie = new InvalidValueExceptionEventArgs(e.ErrorText, value); InvalidValueException?.Invoke(this, ie); }
            return e.Valid;
        }
        internal void RaiseColumnWidthChanged(GridColumn c) => ColumnWidthChanged?.Invoke(this, new ColumnEventArgs(c));
        internal void RaiseColumnPositionChanged() => ColumnPositionChanged?.Invoke(this, EventArgs.Empty);

        /// <summary>Adds a row to the bound list (IBindingList.AddNew or a new element of the list's type).</summary>
        public void AddNewRow()
        {
            if (list == null) return;
            int li;
            // In this stub the new row is committed to the list at once, through EndEdit for a
            // DataRowView. After RefreshData it gets an ordinary data row handle, and InitNewRow
            // and the focus use that handle. In DevExpress the row stays the new item row until it
            // is posted.
            if (list is IBindingList bl && bl.AllowNew) { bl.AddNew(); li = list.Count - 1; if (list[li] is DataRowView drv) drv.EndEdit(); }
            else
            {
                var t = list.GetType().GetInterfaces().FirstOrDefault(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(IList<>))?.GetGenericArguments()[0];
                if (t == null || list.IsFixedSize) return;
                li = list.Add(Activator.CreateInstance(t));
            }
            RefreshData();
            int h = GetRowHandle(li);
            InitNewRow?.Invoke(this, new InitNewRowEventArgs(h));
            FocusedRowHandle = h;
        }
        public void DeleteRow(int rowHandle)
        {
            int li = GetDataSourceRowIndex(rowHandle);
            if (li < 0 || list == null || list.IsFixedSize) return;
            var row = list[li];
            list.RemoveAt(li);
            RowDeleted?.Invoke(this, new RowDeletedEventArgs(rowHandle, li, row));
            RefreshData();
        }
        public void DeleteSelectedRows() { foreach (var li in GetSelectedRows().Where(IsDataRow).Select(GetDataSourceRowIndex).OrderByDescending(i => i).ToList()) DeleteRow(GetRowHandle(li)); }
        public void RefreshRow(int rowHandle) => GridControl?.InvalidateRowHandle(rowHandle);
        /// <summary>
        /// The column argument is ignored, so RefreshRowCell and InvalidateRowCell repaint the
        /// whole row. DevExpress repaints only the given cell.
        /// </summary>
        public void RefreshRowCell(int rowHandle, GridColumn column) => GridControl?.InvalidateRowHandle(rowHandle);
        public void InvalidateRow(int rowHandle) => RefreshRow(rowHandle);
        public void InvalidateRowCell(int rowHandle, GridColumn column) => RefreshRow(rowHandle);
        public void InvalidateColumnHeader(GridColumn column) => GridControl?.Invalidate();
        public override void LayoutChanged() { if (!Locked) GridControl?.RebuildFromView(this); }

        // ----- find panel -----
        public bool IsFindPanelVisible => GridControl?.FindBox != null;
        public void ShowFindPanel() => GridControl?.ShowFindBox(this);
        public void HideFindPanel() { GridControl?.HideFindBox(); ApplyFindFilter(""); }
        public void ApplyFindFilter(string text) { findText = text ?? ""; RefreshData(); }

        // ----- measuring -----
        internal int CalcBestWidth(GridColumn c)
        {
            using (var g = (GridControl?.IsHandleCreated ?? false) ? GridControl.CreateGraphics() : Graphics.FromImage(new Bitmap(1, 1)))
            {
                var font = GridControl?.Font ?? Control.DefaultFont;
                float w = g.MeasureString(c.GetCaption(), font).Width + 20;
                int max = OptionsView.BestFitMaxRowCount > 0 ? Math.Min(OptionsView.BestFitMaxRowCount, display.Count) : display.Count;
                for (int i = 0; i < max; i++) w = Math.Max(w, g.MeasureString(GetRowCellDisplayText(display[i], c), font).Width + 10);
                return (int)Math.Ceiling(w);
            }
        }
        public void BestFitColumns() { BeginUpdate(); foreach (var c in VisibleColumns) if (!c.OptionsColumn.FixedWidth) c.Width = c.GetBestWidth(); EndUpdate(); }
        public void BestFitColumns(bool useVisibleRows) => BestFitColumns();
    }
}
