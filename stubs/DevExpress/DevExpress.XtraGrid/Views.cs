// Stand-in for DevExpress DevExpress.XtraGrid.Views.Base (views, row handles, sorting, grouping, unbound data, selection, events).
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Columns;

namespace DevExpress.XtraGrid.Views.Base
{
    public enum ShowButtonModeEnum { Default, ShowAlways, ShowForFocusedRow, ShowForFocusedCell, ShowOnlyInEditor }
    public enum GridAnimationType { Default, NeverAnimate, AnimateAllContent, AnimateFocusedItem }
    public enum ShowFilterPanelMode { Default, ShowAlways, Never }
    public enum ScrollVisibility { Never, Always, Auto, Vertical, Horizontal, Both }
    public enum ScrollStyleFlags { None = 0, LiveVertScroll = 1, LiveHorzScroll = 2 }

    public class ViewAppearances
    {
        public AppearanceObject Empty { get; } = new AppearanceObject();
        public AppearanceObject HeaderPanel { get; } = new AppearanceObject();
        public AppearanceObject Row { get; } = new AppearanceObject();
        public AppearanceObject EvenRow { get; } = new AppearanceObject();
        public AppearanceObject OddRow { get; } = new AppearanceObject();
        public AppearanceObject FocusedRow { get; } = new AppearanceObject();
        public AppearanceObject FocusedCell { get; } = new AppearanceObject();
        public AppearanceObject SelectedRow { get; } = new AppearanceObject();
        public AppearanceObject GroupRow { get; } = new AppearanceObject();
        public AppearanceObject GroupPanel { get; } = new AppearanceObject();
        public AppearanceObject FooterPanel { get; } = new AppearanceObject();
        public AppearanceObject HideSelectionRow { get; } = new AppearanceObject();
        public AppearanceObject ViewCaption { get; } = new AppearanceObject();
        public AppearanceObject Preview { get; } = new AppearanceObject();
        public AppearanceObject BandPanel { get; } = new AppearanceObject();
        public AppearanceObject ItemNormal { get; } = new AppearanceObject();
        public AppearanceObject ItemSelected { get; } = new AppearanceObject();
        public AppearanceObject ItemHovered { get; } = new AppearanceObject();
        public AppearanceObject ItemPressed { get; } = new AppearanceObject();
        public AppearanceObject ItemDisabled { get; } = new AppearanceObject();
        public AppearanceObject ItemDescriptionNormal { get; } = new AppearanceObject();
        public AppearanceObject ItemDescriptionHovered { get; } = new AppearanceObject();
        public AppearanceObject ItemDescriptionPressed { get; } = new AppearanceObject();
        public AppearanceObject ItemDescriptionDisabled { get; } = new AppearanceObject();
    }

    /// <summary>Base of all views: owner grid, name, caption, appearance, update locking and input events.</summary>
    public abstract class BaseView : Component, ISupportInitialize
    {
        GridControl grid;
        int updateLock;
        string name = "";
        public GridControl GridControl
        {
            get => grid;
            set { if (grid == value) return; grid = value; if (grid != null && grid.MainView == null) grid.MainView = this; OnGridChanged(); }
        }
        public string Name { get => !string.IsNullOrEmpty(name) ? name : Site?.Name ?? ""; set => name = value ?? ""; }
        public string ViewCaption { get; set; } = "";
        public string LevelName { get; set; } = "";
        public object Tag { get; set; }
        public ViewAppearances Appearance { get; } = new ViewAppearances();
        public ViewAppearances AppearancePrint { get; } = new ViewAppearances();
        public int DetailHeight { get; set; } = 350;
        public bool IsDetailView => ParentView != null;
        public BaseView ParentView { get; internal set; }
        /// <summary>
        /// Always false in this stub, whereas the DevExpress view reports true while an
        /// asynchronous data operation is still running.
        /// </summary>
        public bool IsAsyncInProgress => false;
        /// <summary>
        /// Always true in this stub, whereas the DevExpress view reports whether the printing
        /// library is available to the application.
        /// </summary>
        public bool IsPrintingAvailable => true;
        public bool IsVisible => grid != null && grid.MainView == this && grid.Visible;
        public Rectangle ViewRect => grid?.ClientRectangle ?? Rectangle.Empty;
        internal bool Locked => updateLock > 0;
        public virtual void BeginUpdate() => updateLock++;
        public virtual void EndUpdate() { if (updateLock > 0 && --updateLock == 0) LayoutChanged(); }
        public void CancelUpdate() { if (updateLock > 0) updateLock--; }
        public virtual void BeginDataUpdate() => BeginUpdate();
        public virtual void EndDataUpdate() => EndUpdate();
        public virtual void BeginInit() => updateLock++;
        public virtual void EndInit() { if (updateLock > 0) updateLock--; if (updateLock == 0) LayoutChanged(); }
        public abstract void LayoutChanged();
        public abstract void RefreshData();
        public void Invalidate() => grid?.Invalidate();
        public void InvalidateRect(Rectangle r) => grid?.Invalidate(r);
        public bool Focus() => grid?.Focus() ?? false;
        /// <summary>
        /// Only the grid's main view counts as focused in this stub; the DevExpress property
        /// compares against the grid's focused view, so a focused detail view also reports true
        /// there.
        /// </summary>
        public bool IsFocusedView => grid?.MainView == this;
        protected abstract void OnGridChanged();
        public abstract BaseHitInfo CalcHitInfoCore(Point pt);
        public abstract int GetDataSourceRowIndex(int rowHandle);
        public int ViewRowHandleToDataSourceIndex(int rowHandle) => GetDataSourceRowIndex(rowHandle);

        public event MouseEventHandler MouseDown, MouseUp, MouseMove, MouseWheel;
        public event KeyEventHandler KeyDown, KeyUp;
        public event KeyPressEventHandler KeyPress;
        public event EventHandler Click, DoubleClick, GotFocus, LostFocus, Layout;
        public event ProgressChangedEventHandler PrintExportProgress;
        internal void RaiseMouseDown(MouseEventArgs e) => MouseDown?.Invoke(this, e);
        internal void RaiseMouseUp(MouseEventArgs e) => MouseUp?.Invoke(this, e);
        internal void RaiseMouseMove(MouseEventArgs e) => MouseMove?.Invoke(this, e);
        internal void RaiseMouseWheel(MouseEventArgs e) => MouseWheel?.Invoke(this, e);
        internal void RaiseKeyDown(KeyEventArgs e) => KeyDown?.Invoke(this, e);
        internal void RaiseKeyUp(KeyEventArgs e) => KeyUp?.Invoke(this, e);
        internal void RaiseKeyPress(KeyPressEventArgs e) => KeyPress?.Invoke(this, e);
        internal void RaiseClick() => Click?.Invoke(this, EventArgs.Empty);
        internal void RaiseDoubleClick() => DoubleClick?.Invoke(this, EventArgs.Empty);
        internal void RaiseFocus(bool got) => (got ? GotFocus : LostFocus)?.Invoke(this, EventArgs.Empty);
        internal void RaiseLayout() => Layout?.Invoke(this, EventArgs.Empty);
        protected void RaisePrintExportProgress(int percent) => PrintExportProgress?.Invoke(this, new ProgressChangedEventArgs(percent, null));
        public override string ToString() => Name;
    }

    public class BaseHitInfo
    {
        public Point HitPoint { get; set; }
        public BaseView View { get; set; }
    }

    public class ColumnViewOptionsBehavior
    {
        public bool Editable { get; set; } = true;
        public bool ReadOnly { get; set; }
        public DefaultBoolean AllowAddRows { get; set; }
        public DefaultBoolean AllowDeleteRows { get; set; }
        public bool AutoPopulateColumns { get; set; } = true;
        public bool AutoExpandAllGroups { get; set; }
        public DefaultBoolean AllowFixedGroups { get; set; }
        public EditorShowMode EditorShowMode { get; set; }
        public bool AutoSelectAllInEditor { get; set; } = true;
        public bool ImmediateUpdateRowPosition { get; set; } = true;
        public bool FocusLeaveOnTab { get; set; }
        public bool CopyToClipboardWithColumnHeaders { get; set; } = true;
        public bool AllowIncrementalSearch { get; set; }
        public bool KeepFocusedRowOnUpdate { get; set; } = true;
        public bool SmartVertScrollBar { get; set; } = true;
        public Views.Grid.GridEditingMode EditingMode { get; set; }
        public bool AllowPartialGroups { get; set; }
        public bool AutoScrollItemOnMouseClick { get; set; }
        public bool UseOptimizedScrolling { get; set; } = true;
    }
    public class ColumnViewOptionsSelection
    {
        public bool MultiSelect { get; set; }
        public Views.Grid.GridMultiSelectMode MultiSelectMode { get; set; }
        public bool EnableAppearanceFocusedCell { get; set; } = true;
        public bool EnableAppearanceFocusedRow { get; set; } = true;
        public bool EnableAppearanceHideSelection { get; set; } = true;
        public bool InvertSelection { get; set; }
        public bool UseIndicatorForSelection { get; set; } = true;
        public DefaultBoolean ShowCheckBoxSelectorInColumnHeader { get; set; }
        public DefaultBoolean ShowCheckBoxSelectorInGroupRow { get; set; }
        public WinExplorer.IconItemSelectionMode ItemSelectionMode { get; set; }
        public bool AllowMarqueeSelection { get; set; }
    }
    public class ColumnViewOptionsView
    {
        public event EventHandler Changed;
        int lockCount;
        /// <summary>
        /// Only the five option setters that call this raise Changed in this stub; the remaining
        /// options are plain auto-properties that notify nobody when set.
        /// </summary>
        void C() { if (lockCount == 0) Changed?.Invoke(this, EventArgs.Empty); }
        public void BeginUpdate() => lockCount++;
        public void EndUpdate() { if (lockCount > 0 && --lockCount == 0) C(); }
        bool showGroupPanel = true, showIndicator = true, columnAutoWidth = true, showColumnHeaders = true, allowCellMerge;
        public bool ShowGroupPanel { get => showGroupPanel; set { showGroupPanel = value; C(); } }
        public bool ShowIndicator { get => showIndicator; set { showIndicator = value; C(); } }
        public bool ColumnAutoWidth { get => columnAutoWidth; set { columnAutoWidth = value; C(); } }
        public bool ShowColumnHeaders { get => showColumnHeaders; set { showColumnHeaders = value; C(); } }
        public bool AllowCellMerge { get => allowCellMerge; set { allowCellMerge = value; C(); } }
        public bool ShowAutoFilterRow { get; set; }
        public bool AllowHtmlDrawGroups { get; set; } = true;
        public bool AllowHtmlDrawHeaders { get; set; }
        public ShowButtonModeEnum ShowButtonMode { get; set; }
        public Views.Grid.NewItemRowPosition NewItemRowPosition { get; set; }
        public ShowFilterPanelMode ShowFilterPanelMode { get; set; }
        public DefaultBoolean ColumnHeaderAutoHeight { get; set; }
        public bool ShowGroupExpandCollapseButtons { get; set; } = true;
        public DevExpress.XtraEditors.Controls.FilterButtonShowMode HeaderFilterButtonShowMode { get; set; }
        public Views.Grid.GridBestFitMode BestFitMode { get; set; }
        public int BestFitMaxRowCount { get; set; } = -1;
        public bool ShowHorizontalLines { get; set; } = true;
        public bool ShowVerticalLines { get; set; } = true;
        public bool ShowFooter { get; set; }
        public bool ShowViewCaption { get; set; }
        public bool RowAutoHeight { get; set; }
        public bool EnableAppearanceEvenRow { get; set; }
        public bool EnableAppearanceOddRow { get; set; }
        public bool ShowDetailButtons { get; set; } = true;
        public bool ShowChildrenInGroupPanel { get; set; }
        public bool ShowPreview { get; set; }
        public int GroupRowHeight { get; set; } = -1;
        public bool AutoCalcPreviewLineCount { get; set; }
        public bool ShowBands { get; set; } = true;
        public GridAnimationType AnimationType { get; set; }
        public Views.WinExplorer.WinExplorerViewStyle Style { get; set; }
        public ScrollVisibility ScrollVisibility { get; set; } = ScrollVisibility.Auto;
        public bool ShowCheckBoxes { get; set; }
        public bool ShowGroupedColumns { get; set; }
        public bool ShowExpandCollapseButtons { get; set; } = true;
        public bool DrawCheckedItemsAsSelected { get; set; }
        public HorzAlignment ContentHorizontalAlignment { get; set; }
        public DevExpress.Utils.Drawing.ImageLayoutMode ImageLayoutMode { get; set; }
        public DefaultBoolean AllowHtmlText { get; set; }
    }
    public class ColumnViewOptionsCustomization
    {
        public bool AllowFilter { get; set; } = true;
        public bool AllowSort { get; set; } = true;
        public bool AllowGroup { get; set; } = true;
        public bool AllowColumnMoving { get; set; } = true;
        public bool AllowColumnResizing { get; set; } = true;
        public bool AllowQuickHideColumns { get; set; } = true;
        public bool AllowRowSizing { get; set; }
        public bool AllowBandMoving { get; set; } = true;
        public bool AllowBandResizing { get; set; } = true;
        public bool AllowChangeColumnParent { get; set; }
    }
    public class ColumnViewOptionsMenu { public bool EnableColumnMenu { get; set; } = true; public bool EnableGroupPanelMenu { get; set; } = true; public bool EnableFooterMenu { get; set; } = true; public bool EnableGroupRowMenu { get; set; } = true; public bool ShowAutoFilterRowItem { get; set; } = true; }
    public class ColumnViewOptionsClipboard
    {
        public DefaultBoolean AllowCopy { get; set; }
        public DefaultBoolean CopyColumnHeaders { get; set; }
        public DefaultBoolean CopyCollapsedData { get; set; }
        public DevExpress.Export.PasteMode PasteMode { get; set; }
        public DevExpress.Export.ClipboardMode ClipboardMode { get; set; }
    }
    public class ColumnViewOptionsPrint
    {
        public bool UsePrintStyles { get; set; } = true;
        public bool AutoWidth { get; set; } = true;
        public bool AllowMultilineHeaders { get; set; }
        public bool AllowCancelPrintExport { get; set; } = true;
        public bool ExpandAllGroups { get; set; } = true;
        public bool ExpandAllDetails { get; set; }
        public bool PrintDetails { get; set; }
        public bool PrintSelectedRowsOnly { get; set; }
        public bool ShowPrintExportProgress { get; set; } = true;
        public bool PrintHeader { get; set; } = true;
        public bool PrintGroupFooter { get; set; } = true;
        public bool PrintFooter { get; set; } = true;
        public bool PrintHorzLines { get; set; } = true;
        public bool PrintVertLines { get; set; } = true;
        public bool SplitDataCellAcrossPages { get; set; }
    }
    public class ColumnViewOptionsFind { public bool AllowFindPanel { get; set; } = true; public bool AlwaysVisible { get; set; } public bool ShowCloseButton { get; set; } = true; public int FindDelay { get; set; } = 1000; public string FindNullPrompt { get; set; } = ""; }
    public class ColumnViewOptionsFilter { public bool AllowFilterEditor { get; set; } = true; public bool AllowColumnMRUFilterList { get; set; } = true; public bool AllowMRUFilterList { get; set; } = true; public bool AllowFilterIncrementalSearch { get; set; } = true; }
    public class ColumnViewOptionsNavigation { public bool EnterMoveNextColumn { get; set; } public bool AutoFocusNewRow { get; set; } public bool AutoMoveRowFocus { get; set; } = true; public bool UseTabKey { get; set; } = true; }
    public class ColumnViewOptionsHint { public bool ShowColumnHeaderHints { get; set; } = true; public bool ShowCellHints { get; set; } = true; public bool ShowBandHeaderHints { get; set; } = true; }
    public class ColumnViewOptionsEditForm { public Views.Grid.EditFormModifiedAction ActionOnModifiedRowChange { get; set; } }
    public class ColumnViewOptionsDetail { public bool EnableMasterViewMode { get; set; } = true; public bool ShowDetailTabs { get; set; } = true; public bool AllowExpandEmptyDetails { get; set; } }
    public class ColumnViewOptionsLayout { public bool StoreAllOptions { get; set; } public bool StoreAppearance { get; set; } }
}

namespace DevExpress.XtraGrid.Views.Grid
{
    public enum GridEditingMode { Default, Inplace, EditForm, EditFormInplace, EditFormInplaceHideCurrentRow }
    public enum GridMultiSelectMode { RowSelect, CellSelect, CheckBoxRowSelect }
    public enum NewItemRowPosition { None, Top, Bottom }
    public enum DrawFocusRectStyle { None, CellFocus, RowFocus, RowFullFocus }
    public enum GridMenuType { User, Summary, Column, Group, Row, AutoFilter, Footer }
    public enum GridBestFitMode { Default, Fast, Full }
    public enum EditFormModifiedAction { Default, Save, Cancel, Nothing }
}
