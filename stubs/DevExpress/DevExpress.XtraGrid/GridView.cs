// Stand-in for DevExpress DevExpress.XtraGrid.Views.Grid (GridView, hit info, view info), .Drawing, .Localization and .Menu.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;
using DevExpress.XtraPrinting;

namespace DevExpress.XtraGrid.Views.Grid
{
    /// <summary>The tabular view: rows and columns of the grid's data source, shown by the GridControl.</summary>
    public class GridView : ColumnView
    {
        public GridView() { }
        public GridView(GridControl grid) { GridControl = grid; }
        /// <summary>The first data row of a group at any depth; a data row's handle is returned as it is.</summary>
        public int GetDataRowHandleByGroupRowHandle(int groupRowHandle) { var g = Group(groupRowHandle); return g == null ? groupRowHandle : g.DataRows.Count > 0 ? g.DataRows[0] : GridControl.InvalidRowHandle; }
        GridColumn autoFill;
        public GridColumn AutoFillColumn { get => autoFill; set { autoFill = value; LayoutChanged(); } }
        public DrawFocusRectStyle FocusRectStyle { get; set; } = DrawFocusRectStyle.CellFocus;
        public ScrollVisibility HorzScrollVisibility { get; set; } = ScrollVisibility.Auto;
        public ScrollVisibility VertScrollVisibility { get; set; } = ScrollVisibility.Auto;
        public int RowHeight { get; set; } = -1;
        public int ColumnPanelRowHeight { get; set; } = -1;
        public int IndicatorWidth { get; set; } = -1;
        public int LevelIndent { get; set; } = -1;
        public int FixedLineWidth { get; set; } = 2;
        public int PreviewIndent { get; set; } = -1;
        public ScrollStyleFlags ScrollStyle { get; set; } = ScrollStyleFlags.LiveVertScroll | ScrollStyleFlags.LiveHorzScroll;
        public int LeftCoord { get => GridControl?.HorizontalScrollingOffset ?? 0; set { if (GridControl != null) GridControl.HorizontalScrollingOffset = value; } }
        public string GroupFormat { get; set; } = "{0}: [#image]{1} {2}";
        public Rectangle CustomizationFormBounds { get; set; }
        public GridGroupSummaryItemCollection GroupSummary { get; } = new GridGroupSummaryItemCollection();
        public int DetailLevel => IsDetailView ? 1 : 0;
        /// <summary>
        /// In this stub, DataController is only a holder for a list of expanded master row handles.
        /// In DevExpress, the view's DataController is a full data controller object, so code that
        /// reaches other members through it has nothing to call here.
        /// </summary>
        public ExpandedMasterRows DataController { get; } = new ExpandedMasterRows();
        public class ExpandedMasterRows { public List<int> ExpandedMasterRowCollection { get; } = new List<int>(); }

        public event RowCellStyleEventHandler RowCellStyle;
        public event RowStyleEventHandler RowStyle;
        public event RowCellCustomDrawEventHandler CustomDrawCell;
        public event ColumnHeaderCustomDrawEventHandler CustomDrawColumnHeader;
        public event CustomDrawEventHandler CustomDrawEmptyForeground;
        public event RowObjectCustomDrawEventHandler CustomDrawGroupRow;
        public event RowIndicatorCustomDrawEventHandler CustomDrawRowIndicator;
        public event CustomRowCellEditEventHandler CustomRowCellEdit, CustomRowCellEditForEditing;
        public event PopupMenuShowingEventHandler PopupMenuShowing;
        public event RowHeightEventHandler CalcRowHeight;
        public event CellMergeEventHandler CellMerge;
        public event CustomSummaryEventHandler CustomSummaryCalculate;
        public event RowAllowEventHandler GroupRowExpanding, GroupRowCollapsing;
        public event RowEventHandler GroupRowExpanded, GroupRowCollapsed;
        public event EventHandler EndGrouping, StartGrouping;
        public event RowCellClickEventHandler RowCellClick;
        public event RowClickEventHandler RowClick;
        public event CustomMasterRowEventHandler MasterRowExpanded;

        internal bool HasCellStyle => RowCellStyle != null || RowStyle != null;
        internal void RaiseRowCellStyle(RowCellStyleEventArgs e) => RowCellStyle?.Invoke(this, e);
        internal void RaiseRowStyle(RowStyleEventArgs e) => RowStyle?.Invoke(this, e);
        internal bool RaiseCustomDrawCell(RowCellCustomDrawEventArgs e) { CustomDrawCell?.Invoke(this, e); return e.Handled; }
        internal bool RaiseCustomDrawColumnHeader(ColumnHeaderCustomDrawEventArgs e) { CustomDrawColumnHeader?.Invoke(this, e); return e.Handled; }
        internal bool RaiseCustomDrawEmptyForeground(CustomDrawEventArgs e) { CustomDrawEmptyForeground?.Invoke(this, e); return e.Handled; }
        internal bool RaiseCustomDrawGroupRow(RowObjectCustomDrawEventArgs e) { CustomDrawGroupRow?.Invoke(this, e); return e.Handled; }
        internal bool RaiseCustomDrawRowIndicator(RowIndicatorCustomDrawEventArgs e) { CustomDrawRowIndicator?.Invoke(this, e); return e.Handled; }
        internal int RaiseCalcRowHeight(int handle, int height) { if (CalcRowHeight == null) return height; var e = new RowHeightEventArgs(handle, height); CalcRowHeight(this, e); return e.RowHeight; }
        internal bool HasCalcRowHeight => CalcRowHeight != null;
        internal void RaiseRowCellClick(RowCellClickEventArgs e) => RowCellClick?.Invoke(this, e);
        internal void RaiseRowClick(RowClickEventArgs e) => RowClick?.Invoke(this, e);
        internal bool CanMerge(int h1, int h2, GridColumn c)
        {
            var e = new CellMergeEventArgs(h1, h2, c, GetRowCellValue(h1, c), GetRowCellValue(h2, c));
            CellMerge?.Invoke(this, e);
            return e.Handled ? e.Merge : Equals(e.CellValue1, e.CellValue2);
        }

        /// <summary>The editor for a cell: CustomRowCellEdit may replace the column's editor.</summary>
        public RepositoryItem GetRowCellRepositoryItem(int rowHandle, GridColumn column)
        {
            var item = column.RealColumnEdit;
            if (CustomRowCellEdit != null) { var e = new CustomRowCellEditEventArgs(rowHandle, column, item); CustomRowCellEdit(this, e); item = e.RepositoryItem; }
            if (CustomRowCellEditForEditing != null && IsEditing) { var e = new CustomRowCellEditEventArgs(rowHandle, column, item); CustomRowCellEditForEditing(this, e); item = e.RepositoryItem; }
            return item;
        }

        /// <summary>Raises PopupMenuShowing for the point and shows the menu if it has items.</summary>
        internal void ShowContextMenu(Point pt)
        {
            var hi = CalcHitInfo(pt);
            GridMenuType type = hi.InColumnPanel ? GridMenuType.Column : hi.InGroupRow ? GridMenuType.Group : hi.InRow ? GridMenuType.Row : GridMenuType.User;
            var menu = new GridViewMenu(this);
            // The stub builds a default column menu with just three items: Sort Ascending, Sort
            // Descending and Best Fit. Group, row and other menus start empty, so they are shown
            // only if a PopupMenuShowing handler adds items. DevExpress's own default column menu
            // offers more, such as clearing sorting, grouping and the column chooser.
            if (type == GridMenuType.Column && OptionsMenu.EnableColumnMenu && hi.Column != null)
            {
                var col = hi.Column;
                menu.Items.Add(new DevExpress.Utils.Menu.DXMenuItem(Localization.GridLocalizer.Active.GetLocalizedString(Localization.GridStringId.MenuColumnSortAscending), (s, e) => { ClearSorting(); col.SortOrder = ColumnSortOrder.Ascending; }));
                menu.Items.Add(new DevExpress.Utils.Menu.DXMenuItem(Localization.GridLocalizer.Active.GetLocalizedString(Localization.GridStringId.MenuColumnSortDescending), (s, e) => { ClearSorting(); col.SortOrder = ColumnSortOrder.Descending; }));
                menu.Items.Add(new DevExpress.Utils.Menu.DXMenuItem(Localization.GridLocalizer.Active.GetLocalizedString(Localization.GridStringId.MenuColumnBestFit), (s, e) => col.BestFit()));
            }
            var args = new PopupMenuShowingEventArgs(type, menu, hi, pt);
            PopupMenuShowing?.Invoke(this, args);
            if (args.Allow && args.Menu != null && args.Menu.Items.Count > 0) args.Menu.ShowPopup(GridControl, pt);
        }

        public GridHitInfo CalcHitInfo(Point pt) => GridControl?.HitTest(this, pt) ?? new GridHitInfo { HitPoint = pt, View = this };
        public GridHitInfo CalcHitInfo(int x, int y) => CalcHitInfo(new Point(x, y));
        public override BaseHitInfo CalcHitInfoCore(Point pt) => CalcHitInfo(pt);
        public GridViewInfo GetViewInfo() => GridControl?.BuildViewInfo(this) ?? new GridViewInfo();
        /// <summary>
        /// This stub returns null for every row, even when ExpandMasterRow has recorded the row as
        /// expanded. DevExpress returns the detail view that is open for an expanded master row.
        /// </summary>
        public BaseView GetVisibleDetailView(int rowHandle) => null;
        public BaseView GetDetailView(int rowHandle, int relationIndex) => null;
        public void ExpandMasterRow(int rowHandle) => SetMasterRowExpanded(rowHandle, true);
        public void CollapseMasterRow(int rowHandle) => SetMasterRowExpanded(rowHandle, false);
        public void SetMasterRowExpanded(int rowHandle, bool expanded)
        {
            if (expanded && !DataController.ExpandedMasterRowCollection.Contains(rowHandle)) { DataController.ExpandedMasterRowCollection.Add(rowHandle); MasterRowExpanded?.Invoke(this, new CustomMasterRowEventArgs(rowHandle)); }
            if (!expanded) DataController.ExpandedMasterRowCollection.Remove(rowHandle);
        }
        public bool GetMasterRowExpanded(int rowHandle) => DataController.ExpandedMasterRowCollection.Contains(rowHandle);
        public void ExpandGroupRow(int rowHandle) => ChangeGroupRow(rowHandle, true);
        public void CollapseGroupRow(int rowHandle) => ChangeGroupRow(rowHandle, false);
        internal void ChangeGroupRow(int rowHandle, bool expand)
        {
            if (!IsGroupRow(rowHandle) || GetRowExpanded(rowHandle) == expand) return;
            var e = new RowAllowEventArgs(rowHandle, true);
            (expand ? GroupRowExpanding : GroupRowCollapsing)?.Invoke(this, e);
            if (!e.Allow) return;
            SetRowExpanded(rowHandle, expand);
            (expand ? GroupRowExpanded : GroupRowCollapsed)?.Invoke(this, new RowEventArgs(rowHandle));
        }
        /// <summary>Group row caption: "Column: value (count)" per GroupFormat, with CustomColumnDisplayText for the value.</summary>
        public string GetGroupRowDisplayText(int rowHandle)
        {
            var g = Group(rowHandle);
            if (g == null) return "";
            string valueText = GetDisplayText(-1, g.Column, g.Value, true);
            // Here {2} is always the group's data row count, for example "(Count=3)" for three
            // rows. GroupSummary items and CustomSummaryCalculate play no part in it. In
            // DevExpress, {2} holds the group summary text built from the view's group summary
            // items.
            string count = "(Count=" + g.DataRows.Count + ")";
            return (g.Column.GroupFormat.Length > 0 ? g.Column.GroupFormat : GroupFormat).Replace("[#image]", "").Replace("{0}", g.Column.GetCaption()).Replace("{1}", valueText).Replace("{2}", count).Trim();
        }
        public object GetGroupRowValue(int rowHandle) => Group(rowHandle)?.Value;
        public override void RefreshData() { StartGrouping?.Invoke(this, EventArgs.Empty); base.RefreshData(); EndGrouping?.Invoke(this, EventArgs.Empty); }
        internal void RaiseCustomSummary(DevExpress.Data.CustomSummaryEventArgs e) => CustomSummaryCalculate?.Invoke(this, e);
        Form customization;
        /// <summary>The column chooser: a small window with a check box per column that may be shown or hidden.</summary>
        public void ShowCustomization()
        {
            if (customization != null && !customization.IsDisposed) { customization.Activate(); return; }
            // The stub's column chooser is a window of check boxes for showing or hiding columns,
            // titled with a fixed "Customization". DevExpress's Customization Form instead lists
            // the hidden columns, which are dragged to and from the column headers, and takes its
            // caption from the localizer.
            var list = new CheckedListBox { Dock = DockStyle.Fill, CheckOnClick = true };
            var cols = Columns.Where(c => c.OptionsColumn.AllowShowHide && c.OptionsColumn.ShowInCustomizationForm).ToList();
            foreach (var c in cols) list.Items.Add(c.GetCaption(), c.Visible);
            list.ItemCheck += (s, e) => cols[e.Index].Visible = e.NewValue == CheckState.Checked;
            customization = new Form { Text = "Customization", FormBorderStyle = FormBorderStyle.SizableToolWindow, ShowInTaskbar = false, Width = 200, Height = 300 };
            if (!CustomizationFormBounds.IsEmpty) { customization.StartPosition = FormStartPosition.Manual; customization.Bounds = CustomizationFormBounds; }
            customization.Controls.Add(list);
            customization.FormClosed += (s, e) => { CustomizationFormBounds = customization.Bounds; customization = null; };
            customization.Show(GridControl?.FindForm());
        }
        public void HideCustomization() => customization?.Close();
        public void SelectAllInColumn(GridColumn column) { BeginSelection(); foreach (var h in display) SelectCell(h, column); EndSelection(); }

        // ----- clipboard and export -----
        /// <summary>Copies the selected rows (tab-separated, headers if CopyColumnHeaders) to the clipboard.</summary>
        public void CopyToClipboard()
        {
            var cols = VisibleColumns.ToList();
            var sb = new System.Text.StringBuilder();
            if (OptionsClipboard.CopyColumnHeaders != DefaultBoolean.False) sb.AppendLine(string.Join("\t", cols.Select(c => c.GetCaption())));
            foreach (var h in GetSelectedRows().Where(IsDataRow))
            {
                var sel = GetSelectedCells(h);
                sb.AppendLine(string.Join("\t", cols.Where(c => sel.Contains(c)).Select(c => GetRowCellDisplayText(h, c))));
            }
            if (sb.Length > 0) Clipboard.SetText(sb.ToString());
        }
        public void ExportToXlsx(string filePath) => ExportToXlsx(filePath, new XlsxExportOptionsEx());
        public void ExportToXls(string filePath) => ExportToXls(filePath, new XlsExportOptionsEx());
        public void ExportToXlsx(string filePath, XlsxExportOptions options) => GridExporter.Export(this, filePath, DevExpress.XtraExport.ExportTarget.Xlsx, options);
        public void ExportToXls(string filePath, XlsExportOptions options) => GridExporter.Export(this, filePath, DevExpress.XtraExport.ExportTarget.Xls, options);
        public void ExportToCsv(string filePath)
        {
            var cols = VisibleColumns.Where(c => c.OptionsColumn.Printable).ToList();
            var rows = new List<string[]> { cols.Select(c => c.GetCaption()).ToArray() };
            rows.AddRange(display.Where(IsDataRow).Select(h => cols.Select(c => GetRowCellDisplayText(h, c)).ToArray()));
            using (var w = new StreamWriter(filePath)) DevExpress.XtraExport.Csv.CsvWriter.Write(w, rows, ",");
        }
        internal void ReportProgress(int percent) => RaisePrintExportProgress(percent);
        internal override GridColumn CreateColumn() => new GridColumn();
    }

    public class RowEventArgs : EventArgs { public RowEventArgs(int rowHandle) { RowHandle = rowHandle; } public int RowHandle { get; } }
    public delegate void RowEventHandler(object sender, RowEventArgs e);
    public class CustomMasterRowEventArgs : EventArgs { public CustomMasterRowEventArgs(int rowHandle) { RowHandle = rowHandle; } public int RowHandle { get; } public int RelationIndex { get; set; } }
    public delegate void CustomMasterRowEventHandler(object sender, CustomMasterRowEventArgs e);

    /// <summary>Data-aware export of a grid view to Excel: header row, group rows, data rows; raises the options' events.</summary>
    internal static class GridExporter
    {
        public static void Export(GridView view, string path, DevExpress.XtraExport.ExportTarget target, XlExportOptionsBase options)
        {
            var aware = options as IDataAwareExportOptions;
            var cols = view.VisibleColumns.Where(c => c.OptionsColumn.Printable).ToList();
            using (var book = new DevExpress.XtraPrinting.Native.XlBook(target == DevExpress.XtraExport.ExportTarget.Xlsx))
            {
                var sheet = book.AddSheet(DevExpress.XtraExport.Helpers.SheetNameHelper.Sanitize(options.SheetName));
                sheet.ShowGridLines = options.ShowGridLines;
                var formats = new string[cols.Count];
                for (int i = 0; i < cols.Count; i++)
                {
                    var dc = new DevExpress.Export.DocumentColumn { Index = i, FieldName = cols[i].FieldName };
                    aware?.RaiseCustomizeDocumentColumn(new DevExpress.Export.CustomizeDocumentColumnEventArgs { ColumnFieldName = cols[i].FieldName, DocumentColumn = dc });
                    formats[i] = dc.Formatting.NumberFormat;
                    sheet.SetColumnWidthPixels(i, cols[i].VisibleWidth);
                }
                int row = 0;
                for (int i = 0; i < cols.Count; i++)
                {
                    var ce = new DevExpress.Export.CustomizeCellEventArgs { AreaType = DevExpress.Export.SheetAreaType.Header, ColumnFieldName = cols[i].FieldName, Value = cols[i].GetCaption(), DataSourceRowIndex = -1, RowHandle = GridControl.InvalidRowHandle };
                    aware?.RaiseCustomizeCell(ce);
                    sheet.SetValue(row, i, ce.Value, ce.Formatting.NumberFormat, true);
                }
                row++;
                var handles = view.OptionsPrint.PrintSelectedRowsOnly ? view.GetSelectedRows().ToList() : AllRows(view);
                int done = 0;
                foreach (var h in handles)
                {
                    if (view.IsGroupRow(h))
                    {
                        sheet.SetValue(row, 0, view.GetGroupRowDisplayText(h), null, true);
                    }
                    else
                    {
                        int li = view.GetDataSourceRowIndex(h);
                        for (int i = 0; i < cols.Count; i++)
                        {
                            object v = view.GetRowCellValue(h, cols[i]);
                            bool asText = options.TextExportMode == TextExportMode.Text || (aware == null && !options.RawDataMode);
                            if (v is System.Drawing.Image) v = null;
                            else if (asText) v = view.GetRowCellDisplayText(h, cols[i]);
                            var ce = new DevExpress.Export.CustomizeCellEventArgs { AreaType = DevExpress.Export.SheetAreaType.DataArea, ColumnFieldName = cols[i].FieldName, Value = v, DataSourceRowIndex = li, RowHandle = h };
                            ce.Formatting.NumberFormat = formats[i];
                            aware?.RaiseCustomizeCell(ce);
                            sheet.SetValue(row, i, ce.Value, asText ? null : (string)ce.Formatting.NumberFormat ?? (string)ce.Formatting.FormatString);
                        }
                    }
                    aware?.RaiseAfterAddRow(new DevExpress.Export.AfterAddRowEventArgs { DataSourceRowIndex = view.IsGroupRow(h) ? -1 : view.GetDataSourceRowIndex(h), RowHandle = h, DocumentRow = row + 1, ExportContext = sheet });
                    row++;
                    if (handles.Count > 0 && ++done % 100 == 0) view.ReportProgress(done * 100 / handles.Count);
                }
                view.ReportProgress(100);
                book.Save(path);
            }
        }
        static List<int> AllRows(GridView v)
        {
            var res = new List<int>();
            if (v.groups.Count == 0) { res.AddRange(Enumerable.Range(0, v.DataRowCount)); return res; }
            return v.display.ToList();
        }
    }
}

namespace DevExpress.XtraGrid.Views.Grid.ViewInfo
{
    public enum GridHitTest { None, Column, ColumnEdge, ColumnFilterButton, ColumnPanel, RowCell, RowIndicator, Row, GroupRow, GroupPanel, EmptyRow, RowGroupButton, Footer, VScrollBar, HScrollBar, FilterPanel, Band }

    public class GridHitInfo : BaseHitInfo
    {
        public GridHitTest HitTest { get; set; }
        public int RowHandle { get; set; } = GridControl.InvalidRowHandle;
        public GridColumn Column { get; set; }
        public bool InRow => HitTest == GridHitTest.Row || HitTest == GridHitTest.RowCell || HitTest == GridHitTest.RowIndicator || HitTest == GridHitTest.GroupRow;
        public bool InRowCell => HitTest == GridHitTest.RowCell;
        public bool InGroupRow => HitTest == GridHitTest.GroupRow;
        public bool InDataRow => InRow && RowHandle >= 0;
        public bool InColumn => HitTest == GridHitTest.Column || HitTest == GridHitTest.ColumnFilterButton;
        public bool InColumnPanel => HitTest == GridHitTest.Column || HitTest == GridHitTest.ColumnPanel || HitTest == GridHitTest.ColumnEdge || HitTest == GridHitTest.ColumnFilterButton;
        public bool InFilterPanel => HitTest == GridHitTest.FilterPanel;
        public bool IsValid => HitTest != GridHitTest.None;
        public DevExpress.XtraGrid.Views.BandedGrid.GridBand Band { get; set; }
    }

    public class GridCellInfo
    {
        public Rectangle Bounds { get; set; }
        public object CellValue { get; set; }
        public GridColumn Column { get; set; }
        public int RowHandle { get; set; }
        public DevExpress.XtraEditors.ViewInfo.BaseEditViewInfo ViewInfo { get; set; }
    }
    public class GridRowInfo : DevExpress.Utils.Drawing.ObjectInfoArgs
    {
        public int RowHandle { get; set; }
        public int VisibleIndex { get; set; }
        public bool IsGroupRow { get; set; }
    }
    public class GridGroupRowInfo : GridRowInfo
    {
        public GridColumn Column { get; set; }
        public string GroupText { get; set; } = "";
        public string GroupValueText { get; set; } = "";
        public Rectangle ButtonBounds { get; set; }
        public GridView View { get; set; }
    }
    public class GridDataRowInfo : GridRowInfo { }

    /// <summary>Where rows, cells and headers are on screen now.</summary>
    public class GridViewInfo
    {
        internal readonly List<GridCellInfo> cells = new List<GridCellInfo>();
        internal readonly Dictionary<GridColumn, Rectangle> headers = new Dictionary<GridColumn, Rectangle>();
        public List<GridRowInfo> RowsInfo { get; } = new List<GridRowInfo>();
        public Rectangle ViewRect { get; internal set; }
        public Rectangle ClientBounds => ViewRect;
        public GridCellInfo GetGridCellInfo(int rowHandle, GridColumn column) => cells.FirstOrDefault(c => c.RowHandle == rowHandle && c.Column == column);
        public GridCellInfo GetGridCellInfo(GridHitInfo hi) => GetGridCellInfo(hi.RowHandle, hi.Column);
        public int GetColumnLeftCoord(GridColumn column) => headers.TryGetValue(column, out var r) ? r.Left : 0;
        public GridRowInfo GetGridRowInfo(int rowHandle) => RowsInfo.FirstOrDefault(r => r.RowHandle == rowHandle);
        public Drawing.GridColumnInfoArgs ColumnsInfo(GridColumn column) => headers.TryGetValue(column, out var r) ? new Drawing.GridColumnInfoArgs(null, r) { Column = column, Caption = column.GetCaption() } : null;
        public Rectangle GetColumnBounds(GridColumn column) => headers.TryGetValue(column, out var r) ? r : Rectangle.Empty;
        /// <summary>
        /// In this stub, the graphics, minimum height, level, cache flag and column arguments are
        /// all ignored. It only looks up the height of the row's cached bounds, and gives 0 when
        /// the row is not in RowsInfo. DevExpress measures the row's height from its cells.
        /// </summary>
        public int CalcRowHeight(Graphics g, int rowHandle, int min, int level, bool useCache, GridColumn[] columns) => RowsInfo.FirstOrDefault(r => r.RowHandle == rowHandle)?.Bounds.Height ?? 0;
    }
}

namespace DevExpress.XtraGrid.Drawing
{
    public class GridColumnInfoArgs : HeaderObjectInfoArgs
    {
        public GridColumnInfoArgs(GraphicsCache cache, Rectangle bounds) { Cache = cache; Bounds = bounds; CaptionRect = Rectangle.Inflate(bounds, -4, -2); }
        public GridColumn Column { get; set; }
    }
    /// <summary>The filter button drawn in a column header.</summary>
    public class GridFilterButtonInfoArgs : ObjectInfoArgs { public bool Filtered { get; set; } }
}

namespace DevExpress.XtraGrid.Localization
{
    public enum GridStringId { GridGroupPanelText, GridNewRowText, MenuColumnBestFit, MenuColumnSortAscending, MenuColumnSortDescending, MenuColumnClearSorting, MenuGroupPanelFullExpand, MenuGroupPanelFullCollapse, FindControlFindButton, FindControlClearButton, CustomizationCaption, FilterPanelCustomizeButton }

    /// <summary>Texts the grid shows; a subclass set as Active replaces them.</summary>
    public class GridLocalizer
    {
        static GridLocalizer active = new GridLocalizer();
        public static GridLocalizer Active { get => active; set => active = value ?? new GridLocalizer(); }
        public virtual string Language => "English";
        public virtual string GetLocalizedString(GridStringId id)
        {
            switch (id)
            {
                case GridStringId.GridGroupPanelText: return "Drag a column header here to group by that column";
                case GridStringId.GridNewRowText: return "Click here to add a new row";
                case GridStringId.MenuColumnBestFit: return "Best Fit";
                case GridStringId.MenuColumnSortAscending: return "Sort Ascending";
                case GridStringId.MenuColumnSortDescending: return "Sort Descending";
                case GridStringId.MenuColumnClearSorting: return "Clear Sorting";
                case GridStringId.MenuGroupPanelFullExpand: return "Full Expand";
                case GridStringId.MenuGroupPanelFullCollapse: return "Full Collapse";
                case GridStringId.FindControlFindButton: return "Find";
                case GridStringId.FindControlClearButton: return "Clear";
                // Any id without a case here, such as CustomizationCaption or
                // FilterPanelCustomizeButton, is returned as its enum name. DevExpress's localizer
                // supplies a real English text for each id.
                default: return id.ToString();
            }
        }
    }
}

namespace DevExpress.XtraGrid.Menu
{
    public class GridViewColumnMenu : Views.Grid.GridViewMenu { public GridViewColumnMenu(Views.Grid.GridView view) : base(view) { } }
    public class GridViewGroupPanelMenu : Views.Grid.GridViewMenu { public GridViewGroupPanelMenu(Views.Grid.GridView view) : base(view) { } }
}

namespace DevExpress.XtraGrid.Controls
{
    /// <summary>The find panel: a text box whose text filters the view's rows.</summary>
    public class FindControl : Panel
    {
        public FindControl(Views.Base.ColumnView view)
        {
            View = view; Height = 28; Dock = DockStyle.Bottom;
            FindEdit = new TextBox { Dock = DockStyle.Fill };
            FindEdit.TextChanged += (s, e) => View.ApplyFindFilter(FindEdit.Text);
            FindEdit.KeyDown += (s, e) => { if (e.KeyCode == Keys.Escape) View.HideFindPanel(); };
            Controls.Add(FindEdit);
        }
        public Views.Base.ColumnView View { get; }
        public TextBox FindEdit { get; }
    }
}

namespace DevExpress.XtraExport
{
    /// <summary>The file kinds a grid writes.</summary>
    public enum ExportTarget { Xls, Xlsx, Csv }
}

namespace DevExpress.XtraExport.Csv
{
    /// <summary>Writes rows as delimited text, quoting fields that hold the delimiter, quotes or line breaks.</summary>
    public static class CsvWriter
    {
        public static void Write(TextWriter w, IEnumerable<string[]> rows, string delimiter)
        {
            foreach (var r in rows) w.WriteLine(string.Join(delimiter, r.Select(s => Quote(s ?? "", delimiter))));
        }
        static string Quote(string s, string d) => s.Contains(d) || s.IndexOfAny(new[] { '"', '\n', '\r' }) >= 0 ? "\"" + s.Replace("\"", "\"\"") + "\"" : s;
    }
}

namespace DevExpress.XtraExport.Helpers
{
    /// <summary>Excel sheet names: at most 31 characters, none of []:*?/\\.</summary>
    public static class SheetNameHelper
    {
        public static string Sanitize(string name)
        {
            string n = new string((name ?? "Sheet").Select(ch => "[]:*?/\\".IndexOf(ch) >= 0 ? '_' : ch).ToArray());
            if (n.Length == 0) n = "Sheet";
            return n.Length > 31 ? n.Substring(0, 31) : n;
        }
    }
}
