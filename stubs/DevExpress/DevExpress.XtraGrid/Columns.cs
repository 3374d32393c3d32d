// Stand-in for DevExpress DevExpress.XtraGrid and DevExpress.XtraGrid.Columns (grid columns, options, format rules, level tree).
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Views.Base;

namespace DevExpress.XtraGrid
{
    public enum FixedStyle { None, Left, Right, Top, Bottom }
    public enum ColumnSortMode { Default, Value, DisplayText, Custom }
    public enum FormatConditionEnum { None, Equal, NotEqual, Between, NotBetween, Less, Greater, GreaterOrEqual, LessOrEqual, Expression }

    /// <summary>A conditional-format rule on a column (kept with the view; applied by the consumer's own styling events).</summary>
    public class GridFormatRule
    {
        public string Name { get; set; } = "";
        public Columns.GridColumn Column { get; set; }
        public Columns.GridColumn ColumnApplyTo { get; set; }
        public object Rule { get; set; }
        public bool ApplyToRow { get; set; }
        public bool Enabled { get; set; } = true;
    }
    public class GridFormatRuleCollection : Collection<GridFormatRule>
    {
        public GridFormatRule Add(Columns.GridColumn column, object rule) { var r = new GridFormatRule { Column = column, Rule = rule }; Add(r); return r; }
    }

    /// <summary>A master-detail level: the relation name and the view that shows it.</summary>
    public class GridLevelNode
    {
        public string RelationName { get; set; } = "";
        public BaseView LevelTemplate { get; set; }
        public GridLevelNodeCollection Nodes { get; } = new GridLevelNodeCollection();
    }
    public class GridLevelTree : GridLevelNode { }
    public class GridLevelNodeCollection : Collection<GridLevelNode>
    {
        public void AddRange(GridLevelNode[] nodes) { foreach (var n in nodes) Add(n); }
        public GridLevelNode Add(string relationName, BaseView template) { var n = new GridLevelNode { RelationName = relationName, LevelTemplate = template }; Add(n); return n; }
    }
}

namespace DevExpress.XtraGrid.Columns
{
    public class OptionsColumn
    {
        public bool AllowEdit { get; set; } = true;
        public bool AllowFocus { get; set; } = true;
        public bool ReadOnly { get; set; }
        public DefaultBoolean AllowGroup { get; set; }
        public DefaultBoolean AllowSort { get; set; }
        public DefaultBoolean AllowMerge { get; set; }
        public bool AllowMove { get; set; } = true;
        public bool AllowShowHide { get; set; } = true;
        public bool AllowSize { get; set; } = true;
        public bool AllowIncrementalSearch { get; set; } = true;
        public bool FixedWidth { get; set; }
        public bool Printable { get; set; } = true;
        public DefaultBoolean PrintableEx { get; set; }
        public bool ShowCaption { get; set; } = true;
        public bool ShowInCustomizationForm { get; set; } = true;
        public bool TabStop { get; set; } = true;
    }
    public class OptionsColumnFilter
    {
        public bool AllowFilter { get; set; } = true;
        public bool AllowAutoFilter { get; set; } = true;
    }

    /// <summary>A grid column: binds a data field (or unbound data) and carries caption, width, position, sorting and appearance.</summary>
    public class GridColumn : Component
    {
        internal ColumnView view;
        bool visible;
        int visibleIndex = -1, width = 75;
        ColumnSortOrder sortOrder;
        int groupIndex = -1, sortIndex = -1;
        string caption = "", fieldName = "", name = "";
        public GridColumn() { }
        public ColumnView View => view;
        public string Name { get => !string.IsNullOrEmpty(name) ? name : Site?.Name ?? ""; set => name = value ?? ""; }
        public string FieldName { get => fieldName; set { fieldName = value ?? ""; Changed(); } }
        public string Caption { get => caption; set { caption = value ?? ""; Changed(); } }
        public string CustomizationCaption { get; set; } = "";
        public string GetCaption() => string.IsNullOrEmpty(caption) ? fieldName : caption;
        public string ToolTip { get; set; } = "";
        public object Tag { get; set; }
        public UnboundColumnType UnboundType { get; set; }
        public string UnboundExpression { get; set; } = "";
        public bool Visible
        {
            get => visible;
            set { if (visible == value) return; visible = value; if (value && visibleIndex < 0) visibleIndex = view?.Columns.Count(c => c.visible && c != this) ?? 0; if (!value) visibleIndex = -1; view?.OnColumnsChanged(); }
        }
        public int VisibleIndex
        {
            get => visible ? visibleIndex : -1;
            set { visibleIndex = value; visible = value >= 0; view?.OnColumnsChanged(); }
        }
        internal int RawVisibleIndex => visibleIndex;
        /// <summary>
        /// Width is clamped only to MinWidth here, and MaxWidth is stored but never applied. In
        /// DevExpress, a nonzero MaxWidth also caps the column's width.
        /// </summary>
        public int Width { get => width; set { width = Math.Max(MinWidth, value); Changed(); } }
        public float WidthF => width;
        public int MinWidth { get; set; } = 20;
        public int MaxWidth { get; set; }
        public int VisibleWidth => visible ? width : 0;
        public int AbsoluteIndex { get => view?.Columns.IndexOf(this) ?? -1; set => view?.Columns.Move(this, value); }
        public int ColumnHandle => AbsoluteIndex;
        public FixedStyle Fixed { get; set; }
        public ColumnSortOrder SortOrder { get => sortOrder; set { sortOrder = value; if (value == ColumnSortOrder.None) sortIndex = -1; else if (sortIndex < 0) sortIndex = view?.Columns.Count(c => c.sortIndex >= 0) ?? 0; view?.OnSortChanged(); } }
        public int SortIndex { get => sortIndex; set { sortIndex = value; if (value < 0) sortOrder = ColumnSortOrder.None; else if (sortOrder == ColumnSortOrder.None) sortOrder = ColumnSortOrder.Ascending; view?.OnSortChanged(); } }
        public ColumnSortMode SortMode { get; set; }
        public int GroupIndex { get => groupIndex; set { groupIndex = value; view?.OnSortChanged(); } }
        public string GroupFormat { get; set; } = "";
        public RepositoryItem ColumnEdit { get; set; }
        /// <summary>The editor in effect: ColumnEdit, or the grid's default for the column's type.</summary>
        public RepositoryItem RealColumnEdit => ColumnEdit ?? view?.DefaultEditFor(this);
        public FormatInfo DisplayFormat { get; } = new FormatInfo();
        public AppearanceObjectEx AppearanceCell { get; } = new AppearanceObjectEx();
        public AppearanceObjectEx AppearanceHeader { get; } = new AppearanceObjectEx();
        public OptionsColumn OptionsColumn { get; } = new OptionsColumn();
        public OptionsColumnFilter OptionsFilter { get; } = new OptionsColumnFilter();
        public GridColumnImageOptions ImageOptions { get; } = new GridColumnImageOptions();
        public ShowButtonModeEnum ShowButtonMode { get; set; }
        public Type ColumnType => view?.FieldType(this) ?? typeof(object);
        public GridColumnSummaryItemCollection Summary { get; } = new GridColumnSummaryItemCollection();
        public string FilterInfo { get; set; }
        public bool IsFocused => view?.FocusedColumn == this;
        public void BestFit() { Width = GetBestWidth(); }
        /// <summary>Width that fits the header and the shown cells' text.</summary>
        public int GetBestWidth() => view?.CalcBestWidth(this) ?? width;
        public void Resize(int newWidth) => Width = newWidth;
        public override string ToString() => GetCaption();
        /// <summary>Groups the view by this column (appends it to the grouped columns).</summary>
        public void Group() { if (GroupIndex < 0) GroupIndex = view?.Columns.Count(c => c.GroupIndex >= 0) ?? 0; }
        public void UnGroup() => GroupIndex = -1;
        void Changed() => view?.OnColumnsChanged();
    }

    public class GridColumnImageOptions
    {
        public Image Image { get; set; }
        public DevExpress.Utils.Svg.SvgImage SvgImage { get; set; }
        public Size SvgImageSize { get; set; }
        public SvgImageColorizationMode SvgImageColorizationMode { get; set; }
        public StringAlignment Alignment { get; set; }
        public bool HasSvgImage => SvgImage != null;
        public bool HasImage => Image != null;
        int lockCount;
        public void BeginUpdate() => lockCount++;
        public void EndUpdate() { if (lockCount > 0) lockCount--; }
    }

    public class GridSummaryItem
    {
        public GridSummaryItem() { }
        public GridSummaryItem(SummaryItemType type, string fieldName, string format) { SummaryType = type; FieldName = fieldName; DisplayFormat = format; }
        public SummaryItemType SummaryType { get; set; }
        public string FieldName { get; set; } = "";
        public string DisplayFormat { get; set; } = "";
        public object Tag { get; set; }
        public GridColumn ShowInGroupColumnFooter { get; set; }
    }
    public class GridColumnSummaryItem : GridSummaryItem { }
    public class GridColumnSummaryItemCollection : Collection<GridColumnSummaryItem> { }
    public class GridGroupSummaryItem : GridSummaryItem
    {
        public GridGroupSummaryItem() { }
        public GridGroupSummaryItem(SummaryItemType type, string fieldName, GridColumn showIn, string format) : base(type, fieldName, format) { ShowInGroupColumnFooter = showIn; }
    }
    public class GridGroupSummaryItemCollection : Collection<GridGroupSummaryItem>
    {
        public GridGroupSummaryItem Add(SummaryItemType type, string fieldName, GridColumn showIn, string format) { var i = new GridGroupSummaryItem(type, fieldName, showIn, format); Add(i); return i; }
        public GridGroupSummaryItem Add(SummaryItemType type, string fieldName, GridColumn showIn) => Add(type, fieldName, showIn, "");
    }

    public class GridColumnCollection : Collection<GridColumn>
    {
        readonly ColumnView view;
        internal GridColumnCollection(ColumnView view) { this.view = view; }
        internal void Move(GridColumn column, int index) { if (!Items.Remove(column)) return; Items.Insert(Math.Max(0, Math.Min(index, Items.Count)), column); }
        public GridColumn this[string fieldName] => ColumnByFieldName(fieldName);
        public GridColumn ColumnByFieldName(string fieldName) => this.FirstOrDefault(c => string.Equals(c.FieldName, fieldName, StringComparison.Ordinal)) ?? this.FirstOrDefault(c => string.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase));
        public GridColumn ColumnByName(string name) => this.FirstOrDefault(c => c.Name == name);
        public void AddRange(GridColumn[] columns) { view?.BeginUpdate(); try { foreach (var c in columns) Add(c); } finally { view?.EndUpdate(); } }
        /// <summary>Adds a hidden column for the field.</summary>
        public GridColumn AddField(string fieldName) { var c = view.CreateColumn(); c.FieldName = fieldName; c.Name = "col" + fieldName; Add(c); return c; }
        /// <summary>Adds a shown column for the field, after the shown ones.</summary>
        public GridColumn AddVisible(string fieldName) { var c = AddField(fieldName); c.Visible = true; return c; }
        public GridColumn AddVisible(string fieldName, string caption) { var c = AddVisible(fieldName); c.Caption = caption; return c; }
        protected override void InsertItem(int index, GridColumn item) { item.view = view; base.InsertItem(index, item); view?.OnColumnsChanged(); }
        protected override void RemoveItem(int index) { this[index].view = null; base.RemoveItem(index); view?.OnColumnsChanged(); }
        protected override void ClearItems() { foreach (var c in this) c.view = null; base.ClearItems(); view?.OnColumnsChanged(); }
    }

    public class GridColumnReadOnlyCollection : ReadOnlyCollection<GridColumn>
    {
        public GridColumnReadOnlyCollection(IList<GridColumn> list) : base(list) { }
        public GridColumn this[string fieldName] => this.FirstOrDefault(c => c.FieldName == fieldName);
    }
}
