// Stand-in for DevExpress DevExpress.XtraGrid.Views.BandedGrid, .Views.WinExplorer and .Views.Layout (views shown by the same GridControl display).
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;

namespace DevExpress.XtraGrid.Views.BandedGrid
{
    public class OptionsBand { public bool AllowMove { get; set; } = true; public bool AllowSize { get; set; } = true; public bool AllowHotTrack { get; set; } = true; public bool ShowCaption { get; set; } = true; public bool FixedWidth { get; set; } }

    /// <summary>A band: a captioned group of columns; its columns show in band order.</summary>
    public class GridBand : Component
    {
        internal BandedGridView view;
        /// <summary>
        /// Child bands get a collection that holds no view, so adding a child band calls no
        /// LayoutChanged in this stub; DevExpress updates the layout when a child band is added.
        /// </summary>
        public GridBand() { Columns = new BandedGridColumnCollection(this); Children = new GridBandCollection(null, this); }
        public string Name { get; set; } = "";
        public string Caption { get; set; } = "";
        public string ToolTip { get; set; } = "";
        public bool Visible { get; set; } = true;
        public int VisibleIndex { get; set; } = -1;
        public int Width { get; set; } = 75;
        public FixedStyle Fixed { get; set; }
        public object Tag { get; set; }
        public OptionsBand OptionsBand { get; } = new OptionsBand();
        public AppearanceObjectEx AppearanceHeader { get; } = new AppearanceObjectEx();
        public BandedGridColumnCollection Columns { get; }
        public GridBandCollection Children { get; }
        public GridBand ParentBand { get; internal set; }
        public BandedGridView View => view ?? ParentBand?.View;
        public int Index => View?.Bands.IndexOf(this) ?? -1;
        public override string ToString() => Caption;
    }

    public class BandedGridColumnCollection : Collection<BandedGridColumn>
    {
        readonly GridBand band;
        internal BandedGridColumnCollection(GridBand band) { this.band = band; }
        public void AddRange(BandedGridColumn[] cols) { foreach (var c in cols) Add(c); }
        public int VisibleColumnCount => this.Count(c => c.Visible);
        protected override void InsertItem(int index, BandedGridColumn item) { if (item.ownerBand != null && item.ownerBand != band) item.ownerBand.Columns.Remove(item); item.ownerBand = band; base.InsertItem(index, item); band.View?.LayoutChanged(); }
        protected override void RemoveItem(int index) { this[index].ownerBand = null; base.RemoveItem(index); }
    }

    public class GridBandCollection : Collection<GridBand>
    {
        readonly BandedGridView view; readonly GridBand parent;
        internal GridBandCollection(BandedGridView view, GridBand parent) { this.view = view; this.parent = parent; }
        public void AddRange(GridBand[] bands) { foreach (var b in bands) Add(b); }
        public GridBand Add() { var b = new GridBand(); Add(b); return b; }
        public GridBand AddBand(string caption) { var b = new GridBand { Caption = caption, Name = caption }; Add(b); return b; }
        public GridBand this[string name] => this.FirstOrDefault(b => b.Name == name) ?? this.FirstOrDefault(b => b.Caption == name);
        protected override void InsertItem(int index, GridBand item) { item.view = view; item.ParentBand = parent; base.InsertItem(index, item); view?.LayoutChanged(); }
    }

    public class BandedGridColumn : GridColumn
    {
        internal GridBand ownerBand;
        public GridBand OwnerBand { get => ownerBand; set { if (value == ownerBand) return; ownerBand?.Columns.Remove(this); if (value != null) value.Columns.Add(this); else ownerBand = null; View?.LayoutChanged(); } }
        public int RowIndex { get; set; }
        public int ColVIndex { get; set; }
        public bool AutoFillDown { get; set; }
    }

    /// <summary>A grid view whose columns are grouped in bands; columns show band by band.</summary>
    public class BandedGridView : GridView
    {
        public BandedGridView() { Bands = new GridBandCollection(this, null); }
        public BandedGridView(GridControl grid) : this() { GridControl = grid; }
        public GridBandCollection Bands { get; }
        public ViewAppearances AppearanceBand => Appearance;
        internal override GridColumn CreateColumn() => new BandedGridColumn();
        public int BandPanelRowHeight { get; set; } = -1;
        public int MinBandPanelRowCount { get; set; } = 1;
        /// <summary>Bands in order (hidden bands and their columns left out); band order decides column order.</summary>
        internal override IEnumerable<GridColumn> DisplayColumns() => Bands.Count == 0 ? base.DisplayColumns() : ColumnsInBandOrder().Cast<GridColumn>().Concat(base.DisplayColumns().Where(c => !(c is BandedGridColumn b) || b.OwnerBand == null));
        internal IEnumerable<BandedGridColumn> ColumnsInBandOrder()
        {
            IEnumerable<GridBand> Walk(IEnumerable<GridBand> bs) { foreach (var b in bs.Where(x => x.Visible)) { yield return b; foreach (var c in Walk(b.Children)) yield return c; } }
            // Within a band, columns are ordered by RawVisibleIndex alone, and RowIndex, ColVIndex
            // and AutoFillDown are not read here. A DevExpress multi-row band arrangement
            // therefore shows as a single row of columns.
            return Walk(Bands.OrderBy(b => b.Fixed == FixedStyle.Left ? 0 : b.Fixed == FixedStyle.Right ? 2 : 1)).SelectMany(b => b.Columns.Where(c => c.Visible).OrderBy(c => c.RawVisibleIndex));
        }
    }
    /// <summary>
    /// Adds nothing to BandedGridView in this stub, so the free column arrangement of the
    /// DevExpress advanced banded view is not available.
    /// </summary>
    public class AdvBandedGridView : BandedGridView { }
}

namespace DevExpress.XtraGrid.Views.WinExplorer
{
    public enum WinExplorerViewStyle { Default, ExtraLarge, Large, Medium, Small, Tiles, List, Content }
    public enum IconItemSelectionMode { Default, Press, Click }
    public enum SelectionDrawMode { Default, Fill, Border }

    public class WinExplorerViewColumns
    {
        public GridColumn TextColumn { get; set; }
        public GridColumn DescriptionColumn { get; set; }
        public GridColumn CheckBoxColumn { get; set; }
        public GridColumn EnabledColumn { get; set; }
        public GridColumn GroupColumn { get; set; }
        public GridColumn SmallImageColumn { get; set; }
        public GridColumn MediumImageColumn { get; set; }
        public GridColumn LargeImageColumn { get; set; }
        public GridColumn ExtraLargeImageColumn { get; set; }
    }
    public class WinExplorerViewStyleOptions
    {
        public int ItemWidth { get; set; } = -1;
        public int ImageToTextIndent { get; set; } = -1;
        public int VerticalIndent { get; set; } = -1;
        public int HorizontalIndent { get; set; } = -1;
        public Padding ContentMargins { get; set; }
        public SelectionDrawMode SelectionDrawMode { get; set; }
        public Size ImageSize { get; set; }
    }
    public class WinExplorerViewOptionsViewStyles
    {
        public WinExplorerViewStyleOptions Tiles { get; } = new WinExplorerViewStyleOptions();
        public WinExplorerViewStyleOptions Medium { get; } = new WinExplorerViewStyleOptions();
        public WinExplorerViewStyleOptions List { get; } = new WinExplorerViewStyleOptions();
        public WinExplorerViewStyleOptions Large { get; } = new WinExplorerViewStyleOptions();
        public WinExplorerViewStyleOptions Small { get; } = new WinExplorerViewStyleOptions();
        public WinExplorerViewStyleOptions Content { get; } = new WinExplorerViewStyleOptions();
    }

}
namespace DevExpress.XtraGrid.Views.WinExplorer.ViewInfo
{
    using DevExpress.XtraGrid.Views.Base;
    public class WinExplorerViewHitInfo : BaseHitInfo
    {
        public int RowHandle { get; set; } = GridControl.InvalidRowHandle;
        public GridColumn Column { get; set; }
        public bool InItem => RowHandle != GridControl.InvalidRowHandle;
    }
}
namespace DevExpress.XtraGrid.Views.WinExplorer
{
    using DevExpress.XtraGrid.Views.WinExplorer.ViewInfo;
    public class WinExplorerItemViewInfo { public int RowHandle { get; set; } public Rectangle Bounds { get; set; } }
    public class WinExplorerViewItemDoubleClickEventArgs : EventArgs { public WinExplorerViewItemDoubleClickEventArgs(WinExplorerItemViewInfo item, MouseEventArgs e) { ItemInfo = item; MouseArgs = e; } public WinExplorerItemViewInfo ItemInfo { get; } public MouseEventArgs MouseArgs { get; } }
    public delegate void WinExplorerViewItemDoubleClickEventHandler(object sender, WinExplorerViewItemDoubleClickEventArgs e);
    public class WinExplorerViewItemKeyEventArgs : EventArgs { public WinExplorerViewItemKeyEventArgs(WinExplorerItemViewInfo item, KeyEventArgs e) { ItemInfo = item; KeyInfo = e; } public WinExplorerItemViewInfo ItemInfo { get; } public KeyEventArgs KeyInfo { get; } }
    public delegate void WinExplorerViewItemKeyEventHandler(object sender, WinExplorerViewItemKeyEventArgs e);

    public class WinExplorerViewCustomDrawItemEventArgs : CustomDrawEventArgs
    {
        /// <summary>
        /// SelectionBounds is the whole item and ItemSeparatorBounds its bottom one-pixel line
        /// here; DevExpress computes both from the item's layout.
        /// </summary>
        public WinExplorerViewCustomDrawItemEventArgs(GraphicsCache cache, Rectangle bounds, AppearanceObject appearance, WinExplorerItemViewInfo item, bool selected) : base(cache, bounds, appearance) { ItemInfo = item; IsSelected = selected; SelectionBounds = bounds; ItemSeparatorBounds = new Rectangle(bounds.X, bounds.Bottom - 1, bounds.Width, 1); }
        public WinExplorerItemViewInfo ItemInfo { get; }
        public int RowHandle => ItemInfo.RowHandle;
        public bool IsSelected { get; }
        public Rectangle SelectionBounds { get; }
        public Rectangle ItemSeparatorBounds { get; }
        public void Draw() => DefaultDraw();
    }
    public delegate void WinExplorerViewCustomDrawItemEventHandler(object sender, WinExplorerViewCustomDrawItemEventArgs e);

    public class WinExplorerViewOptionsView : ColumnViewOptionsView { }

    /// <summary>An item list view: each row is an item showing its text and description columns.</summary>
    public class WinExplorerView : GridView
    {
        public WinExplorerViewColumns ColumnSet { get; } = new WinExplorerViewColumns();
        public WinExplorerViewOptionsViewStyles OptionsViewStyles { get; } = new WinExplorerViewOptionsViewStyles();
        public event WinExplorerViewItemDoubleClickEventHandler ItemDoubleClick;
        public event WinExplorerViewItemKeyEventHandler ItemKeyDown;
        public event WinExplorerViewCustomDrawItemEventHandler CustomDrawItem;
        public WinExplorerView()
        {
            OptionsView.ShowColumnHeaders = false; OptionsView.ShowIndicator = false;
            // The item double-click fires for the focused row on any double-click of the view,
            // with fixed mouse arguments (left button, two clicks, position 0,0). DevExpress
            // reports the item under the mouse and the real mouse data.
            DoubleClick += (s, e) => { int h = FocusedRowHandle; if (IsDataRow(h)) ItemDoubleClick?.Invoke(this, new WinExplorerViewItemDoubleClickEventArgs(new WinExplorerItemViewInfo { RowHandle = h }, new MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0))); };
            KeyDown += (s, e) => { int h = FocusedRowHandle; if (IsDataRow(h)) ItemKeyDown?.Invoke(this, new WinExplorerViewItemKeyEventArgs(new WinExplorerItemViewInfo { RowHandle = h }, e)); };
        }
        /// <summary>Columns shown for each item: the text column, then the description.</summary>
        internal override IEnumerable<GridColumn> DisplayColumns() => ItemColumns().Any() ? ItemColumns() : base.DisplayColumns();
        internal IEnumerable<GridColumn> ItemColumns() => new[] { ColumnSet.CheckBoxColumn, ColumnSet.TextColumn, ColumnSet.DescriptionColumn }.Where(c => c != null);
        internal bool RaiseCustomDrawItem(WinExplorerViewCustomDrawItemEventArgs e) { CustomDrawItem?.Invoke(this, e); return e.Handled; }
        internal bool HasCustomDrawItem => CustomDrawItem != null;
        public new WinExplorerViewHitInfo CalcHitInfo(Point pt) { var g = base.CalcHitInfo(pt); return new WinExplorerViewHitInfo { HitPoint = pt, View = this, RowHandle = g.InRow ? g.RowHandle : GridControl.InvalidRowHandle, Column = g.Column }; }
    }
}

namespace DevExpress.XtraGrid.Views.Layout
{
    /// <summary>A card layout view; its records show one per row like the grid view.</summary>
    public class LayoutView : GridView { }
    public class LayoutViewColumn : GridColumn { }
}
