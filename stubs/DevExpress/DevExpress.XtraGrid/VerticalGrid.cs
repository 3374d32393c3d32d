// Stand-in for DevExpress DevExpress.XtraVerticalGrid (VGridControl: rows are fields, columns are records), built on DataGridView.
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
using DevExpress.XtraVerticalGrid.Events;
using DevExpress.XtraVerticalGrid.Rows;
using DevExpress.XtraVerticalGrid.ViewInfo;

namespace DevExpress.XtraVerticalGrid
{
    /// <summary>
    /// Shows a data source as a vertical grid on a virtual-mode DataGridView, where each visible
    /// field or category row is one grid row and each record is one column. RefreshDataSource
    /// flattens the row tree into the shown list by walking only visible rows and descending into
    /// expanded ones, then sizes the columns to the record count; the cell-value handlers map grid
    /// positions back through that list. Bound rows read and write values through the source's
    /// property descriptors, and other rows go through CustomUnboundData. Row-collection changes
    /// and the Visible setter trigger a rebuild unless BeginUpdate is holding the update lock, and
    /// the matching EndUpdate releases it and rebuilds once.
    /// </summary>
    public enum MultiSelectMode { RowSelect, CellSelect, RecordSelect, ColumnRowSelect, Row }
    public enum CategoryLevelIndentStyle { SameForAllCategories, Default }
    public enum TreeButtonStyle { Default, ExplorerBar, TreeView }

    public class VGridOptionsBehavior
    {
        public bool Editable { get; set; } = true;
        public bool CopyToClipboardWithRowHeaders { get; set; } = true;
        public bool DragRowHeaders { get; set; } = true;
        public bool ResizeRowHeaders { get; set; } = true;
        public bool ResizeHeaderPanel { get; set; } = true;
        public bool ResizeRowValues { get; set; } = true;
        public bool SmartExpand { get; set; } = true;
        public bool UseEnterAsTab { get; set; }
        public bool UseTabKey { get; set; } = true;
        public bool AutoSelectAllInEditor { get; set; } = true;
        public bool ShowEditorOnMouseUp { get; set; }
        public bool AllowSortRecords { get; set; }
    }
    public class VGridOptionsView
    {
        public int FixedLineWidth { get; set; } = 2;
        public CategoryLevelIndentStyle CategoryLevelIndentStyle { get; set; }
        public bool ShowRootLevelIndent { get; set; } = true;
        public int LevelIndent { get; set; } = -1;
        public bool ShowButtons { get; set; } = true;
        public bool ShowRows { get; set; } = true;
        public bool ShowHorzLines { get; set; } = true;
        public bool ShowVertLines { get; set; } = true;
        public int MinRowAutoHeight { get; set; }
        public bool AutoScaleBands { get; set; }
        public bool ShowFocusedFrame { get; set; } = true;
        public DevExpress.XtraGrid.Views.Base.ScrollVisibility ScrollVisibility { get; set; } = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto;
        public bool FixRowHeaderPanelWidth { get; set; }
    }
    public class VGridOptionsSelectionAndFocus
    {
        public bool MultiSelect { get; set; }
        public MultiSelectMode MultiSelectMode { get; set; }
        public bool EnableAppearanceSelectedRowHeader { get; set; } = true;
        public bool EnableAppearanceFocusedRow { get; set; } = true;
        public bool EnableAppearanceFocusedCell { get; set; } = true;
    }
    public class VGridOptionsFilter { public bool AllowFilter { get; set; } = true; public bool AllowFilterEditor { get; set; } = true; }
    public class VGridOptionsMenu { public bool EnableContextMenu { get; set; } = true; }
    public class VGridAppearances
    {
        public AppearanceObject RowHeaderPanel { get; } = new AppearanceObject();
        public AppearanceObject RecordValue { get; } = new AppearanceObject();
        public AppearanceObject Category { get; } = new AppearanceObject();
        public AppearanceObject FocusedRow { get; } = new AppearanceObject();
        public AppearanceObject FocusedRecord { get; } = new AppearanceObject();
        public AppearanceObject Empty { get; } = new AppearanceObject();
        public AppearanceObject HeaderPanel { get; } = new AppearanceObject();
    }

    public class VGridRows : Collection<BaseRow>
    {
        readonly BaseRow ownerRow; readonly VGridControl grid;
        internal VGridRows(VGridControl grid, BaseRow owner) { this.grid = grid; ownerRow = owner; }
        public void AddRange(BaseRow[] rows) { foreach (var r in rows) Add(r); }
        public BaseRow this[string name] => this.FirstOrDefault(r => r.Name == name);
        public BaseRow GetRowByFieldName(string fieldName, bool recursive = true)
        {
            foreach (var r in this) { if (r.Properties.FieldName == fieldName) return r; if (recursive) { var c = r.ChildRows.GetRowByFieldName(fieldName); if (c != null) return c; } }
            return null;
        }
        protected override void InsertItem(int index, BaseRow item) { item.parent = ownerRow; item.grid = Grid; base.InsertItem(index, item); Grid?.RowsChanged(); }
        protected override void RemoveItem(int index) { base.RemoveItem(index); Grid?.RowsChanged(); }
        protected override void ClearItems() { base.ClearItems(); Grid?.RowsChanged(); }
        VGridControl Grid => grid ?? ownerRow?.Grid;
        internal void AddRaw(BaseRow r) => Items.Add(r);
    }

    /// <summary>The vertical grid: each row shows one field, each column one record of the data source.</summary>
    public class VGridControl : DataGridView, DevExpress.XtraPrinting.IPrintable
    {
        object dataSource;
        IList list;
        PropertyDescriptorCollection props;
        bool syncing;
        int updateLock;
        List<BaseRow> shown = new List<BaseRow>();
        BaseRow focusedRow;

        public VGridControl()
        {
            VirtualMode = true; AllowUserToAddRows = false; AllowUserToDeleteRows = false; AllowUserToResizeRows = false;
            ColumnHeadersVisible = false; RowHeadersWidth = 150; RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.EnableResizing;
            BackgroundColor = SystemColors.Window; SelectionMode = DataGridViewSelectionMode.CellSelect; DoubleBuffered = true;
            Rows = new VGridRows(this, null);
        }
        public new VGridRows Rows { get; }
        public new object DataSource
        {
            get => dataSource;
            set
            {
                dataSource = value;
                object ds = value is IListSource ls ? ls.GetList() : value;
                list = ds as IList ?? (ds is IEnumerable en && !(ds is string) ? en.Cast<object>().ToList() : null);
                props = list is ITypedList tl ? tl.GetItemProperties(null) : list != null && list.Count > 0 && !(list is UnboundSource) && list[0] != null ? TypeDescriptor.GetProperties(list[0]) : null;
                if (list is UnboundSource us) us.ListChanged += (s, e) => RefreshDataSource();
                RefreshDataSource();
            }
        }
        public VGridOptionsBehavior OptionsBehavior { get; } = new VGridOptionsBehavior();
        public VGridOptionsView OptionsView { get; } = new VGridOptionsView();
        public VGridOptionsSelectionAndFocus OptionsSelectionAndFocus { get; } = new VGridOptionsSelectionAndFocus();
        public VGridOptionsFilter OptionsFilter { get; } = new VGridOptionsFilter();
        public VGridOptionsMenu OptionsMenu { get; } = new VGridOptionsMenu();
        public VGridAppearances Appearance { get; } = new VGridAppearances();
        public RepositoryItemCollection RepositoryItems { get; } = new RepositoryItemCollection();
        public ToolTipController ToolTipController { get; set; }
        public SizeF ScaleFactor { get { using (var g = CreateGraphics()) return new SizeF(g.DpiX / 96f, g.DpiY / 96f); } } // Mono lacks Control.DeviceDpi
        public int RowHeaderWidth { get => RowHeadersWidth; set => RowHeadersWidth = Math.Max(4, value); }
        public int RecordWidth { get; set; } = 100;
        public int RecordCount => list?.Count ?? 0;
        /// <summary>
        /// Always true in this stub, unlike DevExpress, where it reports whether the printing
        /// library can be loaded.
        /// </summary>
        public bool IsPrintingAvailable => true;
        public TreeButtonStyle TreeButtonStyle { get; set; }
        public LayoutViewStyle LayoutStyle { get; set; }
        public void BeginDataUpdate() => BeginUpdate();
        public void EndDataUpdate() => EndUpdate();
        public DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum ShowButtonMode { get; set; }
        internal bool FieldReadOnly(string field) => props?.Find(field, false)?.IsReadOnly ?? false;
        /// <summary>
        /// Returns the index unchanged when it lies in 0..RecordCount-1 and -1 otherwise, so record
        /// and data-source indexes never differ in this stub; in DevExpress they can differ once
        /// records are sorted or filtered.
        /// </summary>
        public int GetDataSourceRecordIndex(int recordIndex) => IsValidRecordHandle(recordIndex) ? recordIndex : -1;
        public int GetRecordIndex(int dataSourceIndex) => IsValidRecordHandle(dataSourceIndex) ? dataSourceIndex : -1;
        public string GetCellDisplayText(RowProperties props, int recordIndex) => GetCellDisplayText(props.Row, recordIndex);
        public void SelectCell(int recordIndex, RowProperties props) { int r = shown.IndexOf(props.Row); if (r >= 0 && recordIndex >= 0 && recordIndex < ColumnCount) this[recordIndex, r].Selected = true; }
        public void SelectCell(int recordIndex, BaseRow row) => SelectCell(recordIndex, row.Properties);
        public void SelectRecord(int recordIndex) { if (recordIndex < 0 || recordIndex >= ColumnCount) return; for (int r = 0; r < base.Rows.Count; r++) this[recordIndex, r].Selected = true; }
        public void SelectRow(BaseRow row) { int r = shown.IndexOf(row); if (r >= 0) for (int c = 0; c < ColumnCount; c++) this[c, r].Selected = true; }
        public int[] GetSelectedRecords() => SelectedCells.Cast<DataGridViewCell>().Select(c => c.ColumnIndex).Distinct().OrderBy(i => i).ToArray();
        public BaseRow[] GetSelectedRows() => SelectedCells.Cast<DataGridViewCell>().Select(c => c.RowIndex).Distinct().OrderBy(i => i).Where(i => i < shown.Count).Select(i => shown[i]).ToArray();
        public RowValueInfo[] GetSelectedCells() => SelectedCells.Cast<DataGridViewCell>().Where(c => c.RowIndex < shown.Count).OrderBy(c => c.RowIndex).ThenBy(c => c.ColumnIndex).Select(c => new RowValueInfo(shown[c.RowIndex], c.ColumnIndex)).ToArray();
        public int FocusedRecord { get => CurrentCell?.ColumnIndex ?? -1; set { if (value >= 0 && value < ColumnCount && CurrentCell != null) CurrentCell = this[value, CurrentCell.RowIndex]; } }
        public BaseRow FocusedRow
        {
            get => focusedRow;
            set { int i = shown.IndexOf(value); if (i >= 0 && ColumnCount > 0) CurrentCell = this[Math.Max(0, FocusedRecord), i]; else SetFocusedRow(value); }
        }
        public VGridRows VisibleRows { get { var r = new VGridRows(null, null); foreach (var x in shown) r.AddRaw(x); return r; } }
        public VGridViewInfo ViewInfo => BuildViewInfo();
        public bool IsValidRecordHandle(int record) => record >= 0 && record < RecordCount;
        public DevExpress.XtraEditors.BaseEdit ActiveEditor => host?.Editor ?? (IsCurrentCellInEditMode ? DevExpress.XtraGrid.EditorHost.Wrap(EditingControl) : null);

        public event CustomDataEventHandler CustomUnboundData;
        public event GetCustomRowCellEditEventHandler CustomRecordCellEdit, CustomRecordCellEditForEditing;
        public event CustomDrawRowHeaderCellEventHandler CustomDrawRowHeaderCell;
        public event CustomDrawRowValueCellEventHandler CustomDrawRowValueCell;
        public event FocusedRowChangedEventHandler FocusedRowChanged;
        public event EventHandler ShownEditor, HiddenEditor, FocusedRecordChanged;
        public event CancelEventHandler ShowingEditor;
        public event PopupMenuShowingEventHandler PopupMenuShowing;
        public new event CellValueChangedEventHandler CellValueChanged;
        public event ProgressChangedEventHandler PrintExportProgress;

        /// <summary>Rows of fields: the caption, then one cell per record.</summary>
        public Image GetPrintImage() { var b = new Bitmap(Math.Max(1, Width), Math.Max(1, Height)); DrawToBitmap(b, new Rectangle(Point.Empty, b.Size)); return b; }
        public DevExpress.XtraPrinting.PrintableTable GetPrintTable()
        {
            var t = new DevExpress.XtraPrinting.PrintableTable();
            t.Headers.Add(""); t.Widths.Add(RowHeadersWidth);
            for (int c = 0; c < RecordCount; c++) { t.Headers.Add(Text.Length > 0 && RecordCount == 1 ? Text : ""); t.Widths.Add(c < ColumnCount ? Columns[c].Width : RecordWidth); }
            foreach (var r in shown)
                t.Rows.Add(r is CategoryRow ? new DevExpress.XtraPrinting.PrintableRow(new[] { r.Properties.Caption }, true, r.Level) : new DevExpress.XtraPrinting.PrintableRow(new[] { new string(' ', 2 * r.Level) + r.Properties.Caption }.Concat(Enumerable.Range(0, RecordCount).Select(c => GetCellDisplayText(r, c))).ToArray()));
            return t;
        }
        public void BeginUpdate() => updateLock++;
        public void EndUpdate() { if (updateLock > 0 && --updateLock == 0) RefreshDataSource(); }
        public void ForceInitialize() { if (!IsHandleCreated) CreateControl(); RefreshDataSource(); }
        internal void RowsChanged() { if (updateLock == 0) RefreshDataSource(); }
        public void ShowEditor() { if (CurrentCell != null) BeginEdit(true); }
        public void HideEditor() { host?.Close(false); if (IsCurrentCellInEditMode) { CancelEdit(); EndEdit(); } }
        public bool PostEditor() => (host?.Post() ?? true) && (!IsCurrentCellInEditMode || CommitEdit(DataGridViewDataErrorContexts.Commit));
        public void CloseEditor() { PostEditor(); host?.Close(false); if (IsCurrentCellInEditMode) EndEdit(); }
        public void ExpandAllRows() { foreach (var r in AllRows()) r.Expanded = true; RefreshDataSource(); }
        public void CollapseAllRows() { foreach (var r in AllRows()) r.Expanded = false; RefreshDataSource(); }
        /// <summary>Widens the header and record columns to fit their text.</summary>
        public void BestFit()
        {
            using (var g = CreateGraphics())
            {
                float hw = 40; foreach (var r in shown) hw = Math.Max(hw, g.MeasureString(r.Properties.Caption, Font).Width + 16 + 10 * r.Level);
                RowHeadersWidth = (int)Math.Min(600, hw);
                for (int c = 0; c < ColumnCount; c++)
                {
                    float w = 40; for (int r = 0; r < shown.Count; r++) w = Math.Max(w, g.MeasureString(Convert.ToString(DisplayValue(shown[r], c)), Font).Width + 12);
                    Columns[c].Width = (int)Math.Min(600, w);
                }
            }
        }
        IEnumerable<BaseRow> AllRows() { IEnumerable<BaseRow> Walk(IEnumerable<BaseRow> rs) { foreach (var r in rs) { yield return r; foreach (var c in Walk(r.ChildRows)) yield return c; } } return Walk(Rows); }
        public BaseRow GetRowByFieldName(string fieldName) => Rows.GetRowByFieldName(fieldName);

        /// <summary>Rebuilds the shown rows (expanded categories) and one column per record.</summary>
        public void RefreshDataSource()
        {
            if (updateLock > 0) return;
            syncing = true;
            try
            {
                shown = new List<BaseRow>();
                void Walk(IEnumerable<BaseRow> rs) { foreach (var r in rs) if (r.Visible) { shown.Add(r); if (r.Expanded) Walk(r.ChildRows); } }
                Walk(Rows);
                int records = Math.Max(RecordCount, 0);
                base.Rows.Clear();
                if (Columns.Count != records) { Columns.Clear(); for (int i = 0; i < records; i++) Columns.Add(new DataGridViewTextBoxColumn { Width = RecordWidth, SortMode = DataGridViewColumnSortMode.NotSortable }); }
                ReadOnly = !OptionsBehavior.Editable;
                MultiSelect = OptionsSelectionAndFocus.MultiSelect;
                if (records > 0) RowCount = shown.Count;
                for (int i = 0; i < base.Rows.Count; i++)
                {
                    var r = shown[i];
                    base.Rows[i].HeaderCell.Value = new string(' ', 3 * r.Level) + r.Properties.Caption;
                    base.Rows[i].ReadOnly = r is CategoryRow || r.Properties.ReadOnly || !r.Properties.AllowEdit;
                    if (r.Height > 0) base.Rows[i].Height = r.Height;
                    if (r is CategoryRow) base.Rows[i].DefaultCellStyle.BackColor = SystemColors.ControlLight;
                }
            }
            finally { syncing = false; }
            Invalidate();
        }

        object GetValue(BaseRow row, int record)
        {
            if (row == null || list == null || record < 0 || record >= list.Count || row is CategoryRow) return null;
            var p = row.Properties.UnboundType == UnboundColumnType.Bound ? props?.Find(row.Properties.FieldName, false) : null;
            if (p != null) { var v = p.GetValue(list[record]); return v is DBNull ? null : v; }
            var e = new CustomDataEventArgs(row, record, null, true);
            CustomUnboundData?.Invoke(this, e);
            return e.Value;
        }
        public object GetCellValue(BaseRow row, int recordIndex) => GetValue(row, recordIndex);
        public object GetCellValue(string fieldName, int recordIndex) => GetValue(GetRowByFieldName(fieldName), recordIndex);
        public void SetCellValue(BaseRow row, int recordIndex, object value)
        {
            if (row == null || list == null || recordIndex < 0 || recordIndex >= list.Count) return;
            var p = row.Properties.UnboundType == UnboundColumnType.Bound ? props?.Find(row.Properties.FieldName, false) : null;
            if (p != null) { var t = Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType; p.SetValue(list[recordIndex], value == null || t.IsInstanceOfType(value) ? value : Convert.ChangeType(value, t)); }
            else CustomUnboundData?.Invoke(this, new CustomDataEventArgs(row, recordIndex, value, false));
            CellValueChanged?.Invoke(this, new CellValueChangedEventArgs(row, recordIndex, value));
        }
        public string GetCellDisplayText(BaseRow row, int recordIndex) => Convert.ToString(DisplayValue(row, recordIndex));
        object DisplayValue(BaseRow row, int record)
        {
            var v = GetValue(row, record);
            var item = GetRowEdit(row, record, false);
            if (row.Properties.Format.FormatType != FormatType.None) return row.Properties.Format.GetDisplayText(v);
            return item != null ? item.GetDisplayText(v) : v;
        }
        RepositoryItem GetRowEdit(BaseRow row, int record, bool forEditing)
        {
            var item = row.Properties.RowEdit;
            var h = forEditing ? CustomRecordCellEditForEditing : CustomRecordCellEdit;
            if (h != null) { var e = new GetCustomRowCellEditEventArgs(row, record, item); h(this, e); item = e.RepositoryItem; }
            return item;
        }

        protected override void OnCellValueNeeded(DataGridViewCellValueEventArgs e)
        {
            base.OnCellValueNeeded(e);
            if (e.RowIndex < shown.Count) e.Value = DisplayValue(shown[e.RowIndex], e.ColumnIndex);
        }
        protected override void OnCellValuePushed(DataGridViewCellValueEventArgs e)
        {
            base.OnCellValuePushed(e);
            if (e.RowIndex < shown.Count) SetCellValue(shown[e.RowIndex], e.ColumnIndex, e.Value);
        }
        protected override void OnDataError(bool displayErrorDialogIfNoHandler, DataGridViewDataErrorEventArgs e) { e.ThrowException = false; }
        protected override void OnCellBeginEdit(DataGridViewCellCancelEventArgs e)
        {
            base.OnCellBeginEdit(e);
            var c = new CancelEventArgs(); ShowingEditor?.Invoke(this, c);
            if (c.Cancel) { e.Cancel = true; return; }
            if (e.RowIndex >= shown.Count) return;
            var row = shown[e.RowIndex]; int rec = e.ColumnIndex;
            var item = GetRowEdit(row, rec, true);
            if (DevExpress.XtraGrid.InPlaceEditorHost.Handles(item))
            {
                e.Cancel = true;
                host = host ?? new DevExpress.XtraGrid.InPlaceEditorHost(this);
                host.Show(item, GetValue(row, rec), e.RowIndex, rec, v => { if (!Equals(GetValue(row, rec), v)) SetCellValue(row, rec, v); }, () => HiddenEditor?.Invoke(this, EventArgs.Empty));
                ShownEditor?.Invoke(this, EventArgs.Empty);
            }
        }
        DevExpress.XtraGrid.InPlaceEditorHost host;
        protected override void OnEditingControlShowing(DataGridViewEditingControlShowingEventArgs e) { base.OnEditingControlShowing(e); ShownEditor?.Invoke(this, EventArgs.Empty); }
        protected override void OnCellEndEdit(DataGridViewCellEventArgs e) { base.OnCellEndEdit(e); HiddenEditor?.Invoke(this, EventArgs.Empty); }
        void SetFocusedRow(BaseRow r) { if (r == focusedRow) return; var old = focusedRow; focusedRow = r; FocusedRowChanged?.Invoke(this, new FocusedRowChangedEventArgs(r, old)); }
        protected override void OnCurrentCellChanged(EventArgs e)
        {
            base.OnCurrentCellChanged(e);
            if (host?.Editor != null && CurrentCell != null && (CurrentCell.RowIndex != host.Row || CurrentCell.ColumnIndex != host.Column)) host.Close(true);
            if (syncing || CurrentCell == null) return;
            SetFocusedRow(CurrentCell.RowIndex < shown.Count ? shown[CurrentCell.RowIndex] : null);
            FocusedRecordChanged?.Invoke(this, EventArgs.Empty);
        }
        protected override void OnRowHeaderMouseClick(DataGridViewCellMouseEventArgs e)
        {
            base.OnRowHeaderMouseClick(e);
            if (e.RowIndex >= 0 && e.RowIndex < shown.Count && shown[e.RowIndex].ChildRows.Count > 0) { shown[e.RowIndex].Expanded = !shown[e.RowIndex].Expanded; RefreshDataSource(); }
        }
        protected override void OnCellPainting(DataGridViewCellPaintingEventArgs e)
        {
            base.OnCellPainting(e);
            if (e.RowIndex < 0 || e.RowIndex >= shown.Count) return;
            var row = shown[e.RowIndex];
            using (var cache = new GraphicsCache(e.Graphics))
            {
                if (e.ColumnIndex == -1 && CustomDrawRowHeaderCell != null)
                {
                    var a = new CustomDrawRowHeaderCellEventArgs(cache, e.CellBounds, row, new AppearanceObject(Appearance.RowHeaderPanel)) { defaultDraw = () => e.Paint(e.ClipBounds, DataGridViewPaintParts.All) };
                    CustomDrawRowHeaderCell(this, a);
                    if (a.Handled) e.Handled = true;
                }
                else if (e.ColumnIndex >= 0 && CustomDrawRowValueCell != null)
                {
                    var ap = new AppearanceObject(); ap.BackColor = e.CellStyle.BackColor; ap.ForeColor = e.CellStyle.ForeColor;
                    var a = new CustomDrawRowValueCellEventArgs(cache, e.CellBounds, row, e.ColumnIndex, GetValue(row, e.ColumnIndex), ap) { defaultDraw = () => e.Paint(e.ClipBounds, DataGridViewPaintParts.All) };
                    CustomDrawRowValueCell(this, a);
                    if (a.Handled) e.Handled = true;
                    else { if (ap.Options.UseBackColor) e.CellStyle.BackColor = ap.BackColor; if (ap.Options.UseForeColor) e.CellStyle.ForeColor = ap.ForeColor; }
                }
            }
        }
        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (e.Button != MouseButtons.Right || PopupMenuShowing == null) return;
            var hi = CalcHitInfo(e.Location);
            var args = new PopupMenuShowingEventArgs(new DevExpress.Utils.Menu.DXPopupMenu(), hi.Row, e.Location);
            PopupMenuShowing(this, args);
            if (args.Allow && args.Menu.Items.Count > 0) args.Menu.ShowPopup(this, e.Location);
        }
        protected void RaiseProgress(int p) => PrintExportProgress?.Invoke(this, new ProgressChangedEventArgs(p, null));

        public VGridHitInfo CalcHitInfo(Point pt)
        {
            var t = HitTest(pt.X, pt.Y);
            var hi = new VGridHitInfo { PtMouse = pt };
            if (t.RowIndex >= 0 && t.RowIndex < shown.Count) hi.Row = shown[t.RowIndex];
            hi.RecordIndex = t.ColumnIndex;
            hi.HitInfoType = t.Type == DataGridViewHitTestType.RowHeader ? HitInfoTypeEnum.HeaderCell : t.Type == DataGridViewHitTestType.Cell ? HitInfoTypeEnum.ValueCell : HitInfoTypeEnum.Empty;
            return hi;
        }
        VGridViewInfo BuildViewInfo()
        {
            var vi = new VGridViewInfo();
            int first = FirstDisplayedScrollingRowIndex < 0 ? 0 : FirstDisplayedScrollingRowIndex;
            for (int i = first; i < Math.Min(shown.Count, first + DisplayedRowCount(true)) && i < base.Rows.Count; i++)
            {
                var rb = GetRowDisplayRectangle(i, false);
                vi.RowsViewInfo.Add(new BaseRowViewInfo { Row = shown[i], RowRect = rb, HeaderInfo = new RowHeaderInfo { HeaderRect = new Rectangle(rb.X, rb.Y, RowHeadersWidth, rb.Height) } });
            }
            return vi;
        }
    }
    public enum LayoutViewStyle { SingleRecordView, MultiRecordView, BandsView }
    public enum HitInfoTypeEnum { Empty, HeaderCell, ValueCell, ExpandButton, Row, BandEdge, RecordValueEdge, HeaderSeparator, GripPlace }
    public class VGridHitInfo
    {
        public HitInfoTypeEnum HitInfoType { get; set; }
        public Rows.BaseRow Row { get; set; }
        public int RecordIndex { get; set; } = -1;
        public Point PtMouse { get; set; }
        public int CellIndex => 0;
    }
    /// <summary>A selected cell: its row and record.</summary>
    public class RowValueInfo
    {
        public RowValueInfo(Rows.BaseRow row, int recordIndex) { Row = row; RecordIndex = recordIndex; }
        public Rows.BaseRow Row { get; }
        public Rows.RowProperties Properties => Row.Properties;
        public int RecordIndex { get; }
        public int CellIndex => 0;
    }


}

namespace DevExpress.XtraVerticalGrid.Rows
{
    public class RowProperties
    {
        internal BaseRow row;
        public string Caption { get; set; } = "";
        public string FieldName { get; set; } = "";
        public bool ReadOnly { get; set; }
        public bool AllowEdit { get; set; } = true;
        /// <summary>True when the bound field cannot be written.</summary>
        public bool IsSourceReadOnly => row?.Grid?.FieldReadOnly(FieldName) ?? false;
        public UnboundColumnType UnboundType { get; set; }
        public RepositoryItem RowEdit { get; set; }
        public FormatInfo Format { get; } = new FormatInfo();
        public string ToolTip { get; set; } = "";
        public object Value { get; set; }
        public Image Image { get; set; }
        public RowImageOptions ImageOptions { get; } = new RowImageOptions();
        public BaseRow Row => row;
    }
    public class RowImageOptions { public Image Image { get; set; } public DevExpress.Utils.Svg.SvgImage SvgImage { get; set; } public Size SvgImageSize { get; set; } }
    public class VGridOptionsRow { public bool AllowFocus { get; set; } = true; public bool AllowSize { get; set; } = true; public bool DblClickExpanding { get; set; } = true; public bool AllowMove { get; set; } = true; public bool ShowInCustomizationForm { get; set; } = true; }

    public class BaseRow : Component
    {
        internal BaseRow parent;
        internal VGridControl grid;
        bool visible = true;
        protected BaseRow() { Properties = new RowProperties { row = this }; ChildRows = new VGridRows(null, this); }
        public string Name { get; set; } = "";
        public RowProperties Properties { get; }
        public VGridRows ChildRows { get; }
        public BaseRow ParentRow => parent;
        public VGridControl Grid => grid ?? parent?.Grid;
        public object Tag { get; set; }
        public bool Visible { get => visible; set { visible = value; Grid?.RowsChanged(); } }
        public bool Expanded { get; set; } = true;
        public int Height { get; set; } = -1;
        public bool HasChildren => ChildRows.Count > 0;
        public int Index => (parent?.ChildRows ?? Grid?.Rows)?.IndexOf(this) ?? -1;
        public int VisibleIndex => Grid?.VisibleRows.IndexOf(this) ?? -1;
        public int Level => parent == null ? 0 : parent.Level + 1;
        public DevExpress.XtraGrid.FixedStyle Fixed { get; set; }
        public VGridOptionsRow OptionsRow { get; } = new VGridOptionsRow();
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public AppearanceObject AppearanceCell { get; } = new AppearanceObject();
    }
    public class EditorRow : BaseRow
    {
        public EditorRow() { }
        public EditorRow(string fieldName) { Properties.FieldName = fieldName; Name = "row" + fieldName; }
    }
    public class CategoryRow : BaseRow
    {
        public CategoryRow() { }
        public CategoryRow(string caption) { Properties.Caption = caption; }
    }
}

namespace DevExpress.XtraVerticalGrid.ViewInfo
{
    using DevExpress.XtraVerticalGrid.Rows;
    public class RowHeaderInfo { public Rectangle HeaderRect { get; set; } public Rectangle HeaderCellRect => HeaderRect; }
    public class BaseRowViewInfo
    {
        public BaseRow Row { get; set; }
        public Rectangle RowRect { get; set; }
        public RowHeaderInfo HeaderInfo { get; set; }
    }
    public class VGridViewInfo
    {
        public List<BaseRowViewInfo> RowsViewInfo { get; } = new List<BaseRowViewInfo>();
        public int VisibleRowCount => RowsViewInfo.Count;
        /// <summary>The view info of the row shown at a point (Nothing when none).</summary>
        public BaseRowViewInfo this[Point pt] => RowsViewInfo.FirstOrDefault(r => r.RowRect.Contains(pt));
    }
}

namespace DevExpress.XtraVerticalGrid.Events
{
    using DevExpress.XtraVerticalGrid.Rows;
    public class CustomDataEventArgs : EventArgs
    {
        public CustomDataEventArgs(BaseRow row, int listSourceRowIndex, object value, bool isGetData) { Row = row; ListSourceRowIndex = listSourceRowIndex; Value = value; IsGetData = isGetData; }
        public BaseRow Row { get; }
        public RowProperties RowProperties => Row.Properties;
        public int ListSourceRowIndex { get; }
        public object Value { get; set; }
        public bool IsGetData { get; }
        public bool IsSetData => !IsGetData;
    }
    public delegate void CustomDataEventHandler(object sender, CustomDataEventArgs e);

    public class GetCustomRowCellEditEventArgs : EventArgs
    {
        public GetCustomRowCellEditEventArgs(BaseRow row, int recordIndex, RepositoryItem item) { Row = row; RecordIndex = recordIndex; RepositoryItem = item; }
        public BaseRow Row { get; }
        public int RecordIndex { get; }
        public int CellIndex => 0;
        public RepositoryItem RepositoryItem { get; set; }
    }
    public delegate void GetCustomRowCellEditEventHandler(object sender, GetCustomRowCellEditEventArgs e);

    public class CustomDrawRowEventArgs : DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs
    {
        public CustomDrawRowEventArgs(GraphicsCache cache, Rectangle bounds, BaseRow row, AppearanceObject appearance) : base(cache, bounds, appearance) { Row = row; }
        public BaseRow Row { get; }
    }
    public class CustomDrawRowHeaderCellEventArgs : CustomDrawRowEventArgs
    {
        public CustomDrawRowHeaderCellEventArgs(GraphicsCache cache, Rectangle bounds, BaseRow row, AppearanceObject appearance) : base(cache, bounds, row, appearance) { }
        public string Caption { get => Row.Properties.Caption; set => Row.Properties.Caption = value; }
    }
    public delegate void CustomDrawRowHeaderCellEventHandler(object sender, CustomDrawRowHeaderCellEventArgs e);

    public class CustomDrawRowValueCellEventArgs : CustomDrawRowEventArgs
    {
        public CustomDrawRowValueCellEventArgs(GraphicsCache cache, Rectangle bounds, BaseRow row, int recordIndex, object cellValue, AppearanceObject appearance) : base(cache, bounds, row, appearance) { RecordIndex = recordIndex; CellValue = cellValue; }
        public int RecordIndex { get; }
        public object CellValue { get; }
        public string CellText { get; set; }
    }
    public delegate void CustomDrawRowValueCellEventHandler(object sender, CustomDrawRowValueCellEventArgs e);

    public class FocusedRowChangedEventArgs : EventArgs
    {
        public FocusedRowChangedEventArgs(BaseRow row, BaseRow oldRow) { Row = row; OldRow = oldRow; }
        public BaseRow Row { get; }
        public BaseRow OldRow { get; }
    }
    public delegate void FocusedRowChangedEventHandler(object sender, FocusedRowChangedEventArgs e);

    public class CellValueChangedEventArgs : EventArgs
    {
        public CellValueChangedEventArgs(BaseRow row, int recordIndex, object value) { Row = row; RecordIndex = recordIndex; Value = value; }
        public BaseRow Row { get; }
        public int RecordIndex { get; }
        public object Value { get; }
    }
    public delegate void CellValueChangedEventHandler(object sender, CellValueChangedEventArgs e);

    public class PopupMenuShowingEventArgs : EventArgs
    {
        public PopupMenuShowingEventArgs(DevExpress.Utils.Menu.DXPopupMenu menu, BaseRow row, Point point) { Menu = menu; Row = row; Point = point; }
        public DevExpress.Utils.Menu.DXPopupMenu Menu { get; }
        public BaseRow Row { get; }
        public Point Point { get; }
        public bool Allow { get; set; } = true;
    }
    public delegate void PopupMenuShowingEventHandler(object sender, PopupMenuShowingEventArgs e);
}
