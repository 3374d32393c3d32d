// Stand-in for DevExpress DevExpress.XtraTab (tab control, pages, view info, painters, paint-style registry), a painted WinForms control.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraTab.Drawing;
using DevExpress.XtraTab.Registrator;
using DevExpress.XtraTab.ViewInfo;

namespace DevExpress.XtraTab
{
    public enum TabHeaderLocation { Top, Bottom, Left, Right }
    public enum TabPageImagePosition { Near, Center, Far, None }
    public enum ClosePageButtonShowMode { Default, InActiveTabPageHeader, InAllTabPageHeaders, InActiveTabPageAndTabControlHeader, InAllTabPagesAndTabControlHeader, InAllTabPagesAndTabControlHeaderWithoutHotTrack, InActiveTabPageHeaderAndOnMouseHover, InTabControlHeader }
    public enum XtraTabHitTest { None, PageHeader, PageClient, PageHeaderButtons }

    public interface IXtraTabPage
    {
        string Text { get; }
        bool PageVisible { get; }
        bool PageEnabled { get; }
        Image Image { get; }
        IXtraTab TabControl { get; }
    }

    public interface IXtraTab
    {
        BaseTabControlViewInfo ViewInfo { get; }
        Control OwnerControl { get; }
        int PageCount { get; }
        IXtraTabPage GetTabPage(int index);
        Rectangle Bounds { get; }
    }

    public class TabPageChangedEventArgs : EventArgs
    {
        public TabPageChangedEventArgs(XtraTabPage prevPage, XtraTabPage page) { PrevPage = prevPage; Page = page; }
        public XtraTabPage PrevPage { get; }
        public XtraTabPage Page { get; }
    }
    public delegate void TabPageChangedEventHandler(object sender, TabPageChangedEventArgs e);
    public class TabPageChangingEventArgs : TabPageChangedEventArgs
    {
        public TabPageChangingEventArgs(XtraTabPage prevPage, XtraTabPage page) : base(prevPage, page) { }
        public bool Cancel { get; set; }
    }
    public delegate void TabPageChangingEventHandler(object sender, TabPageChangingEventArgs e);

    public class PageAppearance
    {
        public AppearanceObject Header { get; } = new AppearanceObject();
        public AppearanceObject HeaderActive { get; } = new AppearanceObject();
        public AppearanceObject HeaderDisabled { get; } = new AppearanceObject();
        public AppearanceObject HeaderHotTracked { get; } = new AppearanceObject();
        public AppearanceObject PageClient { get; } = new AppearanceObject();
    }

    public class XtraTabPageImageOptions : ImageCollectionImageOptions { }

    /// <summary>A page of an XtraTabControl.</summary>
    [ToolboxItem(false)]
    public class XtraTabPage : Panel, IXtraTabPage
    {
        bool visible = true, enabled = true; string tooltip;
        public XtraTabPage() { SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint, true); base.Visible = false; }
        public XtraTabPage(string text) : this() { Text = text; }
        public XtraTabControl TabControl => Parent as XtraTabControl;
        IXtraTab IXtraTabPage.TabControl => TabControl;
        public PageAppearance Appearance { get; } = new PageAppearance();
        public XtraTabPageImageOptions ImageOptions { get; } = new XtraTabPageImageOptions();
        public Image Image { get => ImageOptions.GetImage(); set => ImageOptions.Image = value; }
        public int ImageIndex { get => ImageOptions.ImageIndex; set => ImageOptions.ImageIndex = value; }
        public bool ShowCloseButton { get; set; }
        public int TabPageWidth { get; set; }
        public string Tooltip { get => tooltip; set => tooltip = value; }
        public string TooltipTitle { get; set; }
        public SuperToolTip SuperTip { get; set; }
        public bool PageVisible { get => visible; set { visible = value; TabControl?.OnPagesChanged(); } }
        public bool PageEnabled { get => enabled; set { enabled = value; Enabled = value; TabControl?.Invalidate(); } }
        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); TabControl?.Invalidate(); }
        protected override void OnPaintBackground(PaintEventArgs e)
        {
            if (Appearance.PageClient.Options.UseBackColor) e.Graphics.Clear(Appearance.PageClient.BackColor); else base.OnPaintBackground(e);
        }
    }

    public class XtraTabPageCollection : System.Collections.CollectionBase, IEnumerable<XtraTabPage>
    {
        readonly XtraTabControl owner;
        internal XtraTabPageCollection(XtraTabControl o) { owner = o; }
        public XtraTabPage this[int index] => (XtraTabPage)List[index];
        public XtraTabPage Add(XtraTabPage page) { List.Add(page); return page; }
        public XtraTabPage Add(string text) => Add(new XtraTabPage(text));
        public XtraTabPage Add() => Add(new XtraTabPage());
        public void AddRange(XtraTabPage[] pages) { foreach (var p in pages) List.Add(p); }
        public void Insert(int index, XtraTabPage page) => List.Insert(index, page);
        public void Remove(XtraTabPage page) => List.Remove(page);
        public bool Contains(XtraTabPage page) => List.Contains(page);
        public int IndexOf(XtraTabPage page) => List.IndexOf(page);
        public void Move(int newIndex, XtraTabPage page) { List.Remove(page); List.Insert(Math.Min(newIndex, List.Count), page); }
        protected override void OnInsertComplete(int index, object value) { var p = (XtraTabPage)value; if (p.Parent != owner) owner.Controls.Add(p); owner.OnPagesChanged(); }
        protected override void OnRemoveComplete(int index, object value) { owner.Controls.Remove((XtraTabPage)value); owner.OnPagesChanged(); }
        protected override void OnClear() { foreach (XtraTabPage p in List) owner.Controls.Remove(p); }
        protected override void OnClearComplete() => owner.OnPagesChanged();
        internal void AddFromControls(XtraTabPage p) { if (!List.Contains(p)) InnerList.Add(p); owner.OnPagesChanged(); }
        internal void RemoveFromControls(XtraTabPage p) { if (List.Contains(p)) InnerList.Remove(p); owner.OnPagesChanged(); }
        public new IEnumerator<XtraTabPage> GetEnumerator() { foreach (XtraTabPage p in InnerList) yield return p; }
    }

    public class DpiInfo
    {
        readonly Control owner;
        internal DpiInfo(Control c) { owner = c; }
        /// <summary>The dots per inch of the control's display.</summary>
        public int ScaleDpi { get { using (var g = owner.CreateGraphics()) return (int)Math.Round(g.DpiX); } }
    }

    /// <summary>A tab control: painted page headers, one visible page, SelectedPageChanging/Changed events.</summary>
    public class XtraTabControl : XtraEditors.BaseControl, IXtraTab
    {
        XtraTabPage selected;
        string paintStyle = "Skin";
        BaseTabPainter painter;
        XtraTabPage hot;
        public XtraTabControl()
        {
            TabPages = new XtraTabPageCollection(this);
            ViewInfo = new BaseTabControlViewInfo(this);
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint | ControlStyles.Selectable, true);
            TabStop = true;
            ScaleDPI = new DpiInfo(this);
        }
        public XtraTabPageCollection TabPages { get; }
        public BaseTabControlViewInfo ViewInfo { get; }
        public Control OwnerControl => this;
        public int PageCount => TabPages.Count;
        public IXtraTabPage GetTabPage(int index) => TabPages[index];
        public DpiInfo ScaleDPI { get; }
        public PageAppearance AppearancePage { get; } = new PageAppearance();
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        /// <summary>
        /// HeaderLocation, MultiLine, HeaderAutoFill, ClosePageButtonShowMode, the border styles,
        /// Images and PageImagePosition are only stored. Headers are always laid out in one row
        /// along the top, and no close buttons are drawn. The DevExpress control uses these
        /// settings to place and draw its headers.
        /// </summary>
        public TabHeaderLocation HeaderLocation { get; set; }
        public DefaultBoolean ShowTabHeader { get; set; }
        public DefaultBoolean MultiLine { get; set; }
        public DefaultBoolean HeaderAutoFill { get; set; }
        public ClosePageButtonShowMode ClosePageButtonShowMode { get; set; }
        public XtraEditors.Controls.BorderStyles BorderStyle { get; set; }
        public XtraEditors.Controls.BorderStyles BorderStylePage { get; set; }
        public object Images { get; set; }
        public TabPageImagePosition PageImagePosition { get; set; }
        public string PaintStyleName { get => paintStyle; set { paintStyle = value; painter = null; Invalidate(); } }
        public event TabPageChangedEventHandler SelectedPageChanged;
        public event TabPageChangingEventHandler SelectedPageChanging;
        /// <summary>
        /// Nothing in this stub raises CloseButtonClick, since no close button is drawn or
        /// hit-tested.
        /// </summary>
        public event EventHandler CloseButtonClick;
        protected override Size DefaultSize => new Size(300, 300);

        internal BaseTabPainter Painter
        {
            get
            {
                if (painter != null) return painter;
                var reg = PaintStyleCollection.DefaultPaintStyles[paintStyle] ?? PaintStyleCollection.DefaultPaintStyles["Skin"];
                return painter = reg.CreatePainter(this);
            }
        }
        bool HeaderShown => ShowTabHeader != DefaultBoolean.False;
        internal int HeaderHeight => HeaderShown ? Math.Max(Font.Height + 10, 22) : 0;
        public override Rectangle DisplayRectangle => new Rectangle(1, HeaderHeight + 1, Math.Max(0, Width - 2), Math.Max(0, Height - HeaderHeight - 2));

        public XtraTabPage SelectedTabPage
        {
            get => selected;
            set
            {
                if (value == selected || (value != null && !TabPages.Contains(value))) return;
                var args = new TabPageChangingEventArgs(selected, value);
                SelectedPageChanging?.Invoke(this, args);
                if (args.Cancel) return;
                var prev = selected;
                selected = value;
                UpdatePageVisibility();
                SelectedPageChanged?.Invoke(this, new TabPageChangedEventArgs(prev, selected));
            }
        }
        public int SelectedTabPageIndex
        {
            get => selected == null ? -1 : TabPages.IndexOf(selected);
            set => SelectedTabPage = value >= 0 && value < TabPages.Count ? TabPages[value] : null;
        }
        void UpdatePageVisibility()
        {
            foreach (XtraTabPage p in TabPages) { if (p == selected) { p.Bounds = DisplayRectangle; p.Visible = true; } }
            foreach (XtraTabPage p in TabPages) if (p != selected) p.Visible = false;
            Invalidate();
        }
        internal void OnPagesChanged()
        {
            if (selected != null && (!TabPages.Contains(selected) || !selected.PageVisible)) { selected = null; }
            if (selected == null) foreach (XtraTabPage p in TabPages) if (p.PageVisible) { SelectedTabPage = p; break; }
            UpdatePageVisibility();
            PerformLayout();
        }
        protected override void OnControlAdded(ControlEventArgs e) { if (e.Control is XtraTabPage p) TabPages.AddFromControls(p); base.OnControlAdded(e); }
        protected override void OnControlRemoved(ControlEventArgs e) { if (e.Control is XtraTabPage p && !Disposing) TabPages.RemoveFromControls(p); base.OnControlRemoved(e); }
        protected override void OnLayout(LayoutEventArgs e) { base.OnLayout(e); ViewInfo.Calc(); if (selected != null) selected.Bounds = DisplayRectangle; }
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            ViewInfo.Calc();
            using (var cache = new Utils.Drawing.GraphicsCache(e.Graphics))
            {
                var args = new TabDrawArgs(cache, ViewInfo, ClientRectangle);
                Painter.Draw(args);
            }
        }
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            var hit = ViewInfo.CalcHitInfo(e.Location);
            if (e.Button == MouseButtons.Left && hit.HitTest == XtraTabHitTest.PageHeader && hit.Page is XtraTabPage p && p.PageEnabled) { SelectedTabPage = p; Focus(); }
        }
        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            var hit = ViewInfo.CalcHitInfo(e.Location);
            var p = hit.HitTest == XtraTabHitTest.PageHeader ? hit.Page as XtraTabPage : null;
            if (p == hot) return;
            hot = p; Invalidate();
            if (p != null && !string.IsNullOrEmpty(p.Tooltip)) TipController.ShowHint(p.Tooltip, PointToScreen(new Point(e.X + 12, e.Y + 18)));
        }
        protected override void OnMouseLeave(EventArgs e) { base.OnMouseLeave(e); hot = null; Invalidate(); }
        internal XtraTabPage HotPage => hot;
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            if ((keyData & ~Keys.Shift) == (Keys.Control | Keys.Tab) && TabPages.Count > 0)
            {
                int n = TabPages.Count, i = SelectedTabPageIndex, step = (keyData & Keys.Shift) != 0 ? n - 1 : 1;
                for (int k = 0; k < n; k++) { i = (i + step) % n; if (TabPages[i].PageVisible && TabPages[i].PageEnabled) { SelectedTabPageIndex = i; return true; } }
            }
            return base.ProcessCmdKey(ref msg, keyData);
        }
        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.KeyCode == Keys.Left || e.KeyCode == Keys.Right)
            {
                int n = TabPages.Count, i = SelectedTabPageIndex;
                for (int k = 0; k < n; k++) { i = (i + (e.KeyCode == Keys.Right ? 1 : n - 1)) % n; if (TabPages[i].PageVisible && TabPages[i].PageEnabled) { SelectedTabPageIndex = i; break; } }
                e.Handled = true;
            }
        }
        protected override bool IsInputKey(Keys keyData) => keyData == Keys.Left || keyData == Keys.Right || base.IsInputKey(keyData);
        protected override bool ProcessMnemonic(char charCode)
        {
            foreach (XtraTabPage p in TabPages) if (p.PageVisible && p.PageEnabled && IsMnemonic(charCode, p.Text)) { SelectedTabPage = p; return true; }
            return base.ProcessMnemonic(charCode);
        }
        public BaseTabHitInfo CalcHitInfo(Point p) => ViewInfo.CalcHitInfo(p);
        public void BeginUpdate() => SuspendLayout();
        public void EndUpdate() { ResumeLayout(true); OnPagesChanged(); }
        /// <summary>
        /// The body is empty, so the call does nothing. In the DevExpress control, this call
        /// scrolls the header row until the page's header can be seen.
        /// </summary>
        public void MakePageVisible(XtraTabPage page) { }
    }
}

namespace DevExpress.XtraTab.ViewInfo
{
    public class BaseTabPageViewInfo
    {
        internal BaseTabPageViewInfo(IXtraTabPage page) { Page = page; }
        public IXtraTabPage Page { get; }
        public Rectangle Bounds { get; internal set; }
        public int VisibleIndex { get; internal set; } = -1;
    }

    public class BaseTabPageViewInfoCollection : List<BaseTabPageViewInfo>
    {
        public BaseTabPageViewInfo this[IXtraTabPage page] { get { foreach (var v in this) if (v.Page == page) return v; return null; } }
    }

    public class BaseTabHeaderViewInfo
    {
        public BaseTabPageViewInfoCollection AllPages { get; } = new BaseTabPageViewInfoCollection();
        public BaseTabPageViewInfoCollection VisiblePages { get; } = new BaseTabPageViewInfoCollection();
        public Rectangle Bounds { get; internal set; }
    }

    public class BaseTabHitInfo
    {
        public XtraTabHitTest HitTest { get; internal set; }
        public IXtraTabPage Page { get; internal set; }
        public Point HitPoint { get; internal set; }
    }

    /// <summary>Where the headers of the pages lie.</summary>
    public class BaseTabControlViewInfo
    {
        readonly XtraTabControl owner;
        internal BaseTabControlViewInfo(XtraTabControl o) { owner = o; }
        public IXtraTab TabControl => owner;
        public BaseTabHeaderViewInfo HeaderInfo { get; } = new BaseTabHeaderViewInfo();
        public int VisiblePagesCount => HeaderInfo.VisiblePages.Count;
        public IXtraTabPage SelectedTabPage => owner.SelectedTabPage;
        public AppearanceObject PaintAppearance
        {
            get { var a = new PaintAppearanceObject(owner.AppearancePage.Header); if (!a.Options.UseFont) a.Font = owner.Font; return a; }
        }
        public Rectangle Bounds => owner.ClientRectangle;
        public Rectangle PageClientBounds => owner.DisplayRectangle;
        internal void Calc()
        {
            HeaderInfo.AllPages.Clear(); HeaderInfo.VisiblePages.Clear();
            int x = 2, h = owner.HeaderHeight, vi = 0;
            using (var g = owner.CreateGraphics())
                foreach (XtraTabPage p in owner.TabPages)
                {
                    var v = new BaseTabPageViewInfo(p);
                    if (p.PageVisible && h > 0)
                    {
                        var img = p.Image;
                        int w = p.TabPageWidth > 0 ? p.TabPageWidth : TextRenderer.MeasureText(g, p.Text ?? "", owner.Font).Width + 16 + (img == null ? 0 : img.Width + 4);
                        v.Bounds = new Rectangle(x, 2, w, h - 2); v.VisibleIndex = vi++; x += w;
                        HeaderInfo.VisiblePages.Add(v);
                    }
                    HeaderInfo.AllPages.Add(v);
                }
            HeaderInfo.Bounds = new Rectangle(0, 0, owner.Width, h);
        }
        public BaseTabHitInfo CalcHitInfo(Point p)
        {
            Calc();
            var hit = new BaseTabHitInfo { HitPoint = p };
            // Only PageHeader, PageClient and None can come out of this hit test, never
            // PageHeaderButtons, because the stub draws no header buttons.
            foreach (var v in HeaderInfo.VisiblePages) if (v.Bounds.Contains(p)) { hit.HitTest = XtraTabHitTest.PageHeader; hit.Page = v.Page; return hit; }
            if (owner.DisplayRectangle.Contains(p)) { hit.HitTest = XtraTabHitTest.PageClient; hit.Page = owner.SelectedTabPage; }
            return hit;
        }
    }

    public class PaintAppearanceObject : AppearanceObject
    {
        public PaintAppearanceObject(AppearanceObject parent) : base(parent) { }
        public Brush GetForeBrush(Utils.Drawing.GraphicsCache cache) => cache.GetSolidBrush(Options.UseForeColor ? ForeColor : SystemColors.ControlText);
        public Brush GetBackBrush(Utils.Drawing.GraphicsCache cache) => cache.GetSolidBrush(Options.UseBackColor ? BackColor : SystemColors.Control);
    }
}

namespace DevExpress.XtraTab.Drawing
{
    public class TabDrawArgs
    {
        public TabDrawArgs(Utils.Drawing.GraphicsCache cache, BaseTabControlViewInfo viewInfo, Rectangle bounds) { Cache = cache; ViewInfo = viewInfo; Bounds = bounds; }
        public Utils.Drawing.GraphicsCache Cache { get; }
        public Graphics Graphics => Cache.Graphics;
        public BaseTabControlViewInfo ViewInfo { get; }
        public Rectangle Bounds { get; }
    }

    /// <summary>Paints the tab control: the header strip with one tab per visible page, then the page border.</summary>
    public class BaseTabPainter
    {
        public BaseTabPainter(IXtraTab tabControl) { TabControl = tabControl; }
        public IXtraTab TabControl { get; }
        public virtual void Draw(TabDrawArgs e)
        {
            var owner = (XtraTabControl)TabControl.OwnerControl;
            e.Graphics.Clear(owner.Parent?.BackColor ?? SystemColors.Control);
            var client = owner.DisplayRectangle;
            e.Graphics.FillRectangle(SystemBrushes.Control, Rectangle.Inflate(client, 1, 1));
            e.Graphics.DrawRectangle(SystemPens.ControlDark, client.X - 1, client.Y - 1, client.Width + 1, client.Height + 1);
            DrawHeader(e);
        }
        protected virtual void DrawHeader(TabDrawArgs e)
        {
            var owner = (XtraTabControl)TabControl.OwnerControl;
            foreach (var v in e.ViewInfo.HeaderInfo.VisiblePages)
            {
                var p = (XtraTabPage)v.Page;
                bool sel = p == owner.SelectedTabPage, hot = p == owner.HotPage;
                var r = v.Bounds;
                if (!sel) r = new Rectangle(r.X, r.Y + 2, r.Width, r.Height - 2);
                var a = sel && p.Appearance.HeaderActive.Options.UseBackColor ? p.Appearance.HeaderActive : p.Appearance.Header;
                var back = a.Options.UseBackColor ? a.BackColor : sel ? SystemColors.Control : hot ? SystemColors.ControlLightLight : SystemColors.ControlLight;
                using (var b = new SolidBrush(back)) e.Graphics.FillRectangle(b, r);
                e.Graphics.DrawRectangle(SystemPens.ControlDark, r.X, r.Y, r.Width - 1, r.Height);
                if (sel) e.Graphics.DrawLine(SystemPens.Control, r.X + 1, r.Bottom, r.Right - 2, r.Bottom);
                var tr = Rectangle.Inflate(r, -6, 0);
                var img = p.Image;
                if (img != null) { e.Graphics.DrawImage(img, tr.X, tr.Y + (tr.Height - img.Height) / 2, img.Width, img.Height); tr.X += img.Width + 4; tr.Width -= img.Width + 4; }
                var fore = !p.PageEnabled ? SystemColors.GrayText : a.Options.UseForeColor ? a.ForeColor : SystemColors.ControlText;
                TextRenderer.DrawText(e.Graphics, p.Text ?? "", a.Options.UseFont ? a.Font : owner.Font, tr, fore, TextFormatFlags.VerticalCenter | TextFormatFlags.Left | TextFormatFlags.SingleLine);
                if (sel && owner.Focused) ControlPaint.DrawFocusRectangle(e.Graphics, Rectangle.Inflate(r, -3, -3));
            }
        }
    }
    /// <summary>
    /// This painter adds nothing to BaseTabPainter, so the "Skin" style draws the same plain
    /// system-colored tabs as "Standard". The DevExpress skin painter draws its tabs from the
    /// active skin.
    /// </summary>
    public class SkinTabPainter : BaseTabPainter { public SkinTabPainter(IXtraTab tabControl) : base(tabControl) { } }
}

namespace DevExpress.XtraTab.Registrator
{
    /// <summary>A named paint style that makes the painter of tab controls.</summary>
    public class BaseViewInfoRegistrator
    {
        public virtual string ViewName => "Standard";
        public virtual BaseTabPainter CreatePainter(IXtraTab tabControl) => new BaseTabPainter(tabControl);
    }
    public class SkinViewInfoRegistrator : BaseViewInfoRegistrator
    {
        public override string ViewName => "Skin";
        public override BaseTabPainter CreatePainter(IXtraTab tabControl) => new SkinTabPainter(tabControl);
    }

    public class PaintStyleCollection : List<BaseViewInfoRegistrator>
    {
        /// <summary>
        /// The registry holds only the Standard and Skin styles, where the DevExpress registry has
        /// other paint styles as well. Any other name set on PaintStyleName falls back to Skin
        /// through the Painter property.
        /// </summary>
        public static PaintStyleCollection DefaultPaintStyles { get; } = new PaintStyleCollection { new BaseViewInfoRegistrator(), new SkinViewInfoRegistrator() };
        /// <summary>Adds a style; a later style with the same name replaces the earlier one.</summary>
        public new void Add(BaseViewInfoRegistrator r) { RemoveAll(x => x.ViewName == r.ViewName); base.Add(r); }
        public BaseViewInfoRegistrator this[string name] { get { foreach (var r in this) if (r.ViewName == name) return r; return null; } }
    }
}
