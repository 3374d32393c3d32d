// Stand-in for DevExpress DevExpress.Utils.Menu (DXPopupMenu and its items), shown as a WinForms ContextMenuStrip.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.Utils.Menu
{
    public enum MenuViewType { Standard, Menu, RibbonMiniToolbar, Toolbar }

    /// <summary>A control that a drop-down button opens.</summary>
    public interface IDXDropDownControl
    {
        void Show(IDXMenuManager manager, Control control, Point pos);
        void Hide();
        bool Visible { get; }
        event EventHandler CloseUp;
    }
    public interface IDXMenuManager { }

    public class DXMenuItemEventArgs : EventArgs
    {
        public DXMenuItemEventArgs(DXMenuItem item) { Item = item; }
        public DXMenuItem Item { get; }
    }

    public class DXMenuItem
    {
        public DXMenuItem() { }
        public DXMenuItem(string caption) { Caption = caption; }
        public DXMenuItem(string caption, EventHandler click) : this(caption) { if (click != null) Click += click; }
        public DXMenuItem(string caption, EventHandler click, Image image) : this(caption, click) { Image = image; }
        public DXMenuItem(string caption, EventHandler click, Image image, Image imageDisabled) : this(caption, click, image) { }
        public DXMenuItem(string caption, EventHandler click, Svg.SvgImage svgImage, Size svgSize) : this(caption, click) { ImageOptions.SvgImage = svgImage; ImageOptions.SvgImageSize = svgSize; }
        public string Caption { get; set; }
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public bool BeginGroup { get; set; }
        public object Tag { get; set; }
        public Shortcut Shortcut { get; set; }
        public Keys ShortcutKeys { get; set; }
        public string ShortcutKeyDisplayString { get; set; }
        public SuperToolTip SuperTip { get; set; }
        public DXMenuItemImageOptions ImageOptions { get; } = new DXMenuItemImageOptions();
        public Image Image { get => ImageOptions.Image; set => ImageOptions.Image = value; }
        public Svg.SvgImage SvgImage { get => ImageOptions.SvgImage; set => ImageOptions.SvgImage = value; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public DXSubMenuItem Collection { get; internal set; }
        public event EventHandler Click;
        public virtual void GenerateClickEvent() { OnClick(); }
        protected virtual void OnClick()
        {
            Click?.Invoke(this, EventArgs.Empty);
            DXSubMenuItem p = Collection;
            while (p != null && !(p is DXPopupMenu)) p = p.Collection;
            (p as DXPopupMenu)?.RaiseItemClick(this);
        }
        internal virtual ToolStripItem CreateStripItem()
        {
            var mi = new ToolStripMenuItem(Caption) { Enabled = Enabled, Visible = Visible, Tag = this, Image = ImageOptions.GetImage() };
            if (ShortcutKeys != Keys.None) mi.ShortcutKeys = ShortcutKeys;
            if (!string.IsNullOrEmpty(ShortcutKeyDisplayString)) mi.ShortcutKeyDisplayString = ShortcutKeyDisplayString;
            if (SuperTip != null) mi.ToolTipText = SuperTip.ToString();
            mi.Click += (s, e) => OnClick();
            return mi;
        }
    }
    public class DXMenuItemImageOptions : ImageCollectionImageOptions { }

    public class DXMenuCheckItem : DXMenuItem
    {
        public DXMenuCheckItem() { }
        public DXMenuCheckItem(string caption) : base(caption) { }
        public DXMenuCheckItem(string caption, bool check) : base(caption) { Checked = check; }
        public DXMenuCheckItem(string caption, bool check, Image image, EventHandler checkedChanged) : base(caption, null, image) { Checked = check; if (checkedChanged != null) CheckedChanged += checkedChanged; }
        bool chk;
        public bool Checked { get => chk; set { if (chk == value) return; chk = value; CheckedChanged?.Invoke(this, EventArgs.Empty); } }
        public event EventHandler CheckedChanged;
        protected override void OnClick() { Checked = !Checked; base.OnClick(); }
        internal override ToolStripItem CreateStripItem() { var mi = (ToolStripMenuItem)base.CreateStripItem(); mi.Checked = Checked; return mi; }
    }

    public class DXMenuItemCollection : List<DXMenuItem>
    {
        readonly DXSubMenuItem owner;
        public DXMenuItemCollection(DXSubMenuItem owner) { this.owner = owner; }
        public new DXMenuItem Add(DXMenuItem item) { item.Collection = owner; base.Add(item); return item; }
        public new void Insert(int index, DXMenuItem item) { item.Collection = owner; base.Insert(index, item); }
        public DXMenuItem this[string caption] { get { foreach (var i in this) if (i.Caption == caption) return i; return null; } }
        public int VisibleItemCount { get { int n = 0; foreach (var i in this) if (i.Visible) n++; return n; } }
    }

    public class DXSubMenuItem : DXMenuItem
    {
        public DXSubMenuItem() { Items = new DXMenuItemCollection(this); }
        public DXSubMenuItem(string caption) : base(caption) { Items = new DXMenuItemCollection(this); }
        public DXSubMenuItem(string caption, EventHandler beforePopup) : this(caption) { if (beforePopup != null) BeforePopup += beforePopup; }
        public DXMenuItemCollection Items { get; }
        public event EventHandler BeforePopup;
        protected void RaiseBeforePopup() { BeforePopup?.Invoke(this, EventArgs.Empty); }
        internal override ToolStripItem CreateStripItem()
        {
            var mi = new ToolStripMenuItem(Caption) { Enabled = Enabled, Visible = Visible, Tag = this, Image = ImageOptions.GetImage() };
            mi.DropDownOpening += (s, e) => { RaiseBeforePopup(); Fill(mi.DropDownItems); };
            Fill(mi.DropDownItems);
            return mi;
        }
        internal void Fill(ToolStripItemCollection target)
        {
            target.Clear();
            foreach (var i in Items)
            {
                if (!i.Visible) continue;
                if (i.BeginGroup && target.Count > 0) target.Add(new ToolStripSeparator());
                target.Add(i.CreateStripItem());
            }
        }
    }

    /// <summary>A popup menu; ShowPopup opens it as a ContextMenuStrip.</summary>
    public class DXPopupMenu : DXSubMenuItem, IDXDropDownControl
    {
        ContextMenuStrip strip;
        public DXPopupMenu() { }
        public DXPopupMenu(EventHandler beforePopup) : base("", beforePopup) { }
        /// <summary>
        /// Stored only: the menu always opens as a ContextMenuStrip, whereas DevExpress uses this
        /// value to choose how the menu is drawn, such as a mini toolbar.
        /// </summary>
        public MenuViewType MenuViewType { get; set; }
        /// <summary>Raised after any item of the menu (or its submenus) is clicked.</summary>
        public event EventHandler<DXMenuItemEventArgs> ItemClick;
        internal void RaiseItemClick(DXMenuItem item) => ItemClick?.Invoke(this, new DXMenuItemEventArgs(item));
        public bool Visible => strip != null && strip.Visible;
        public event EventHandler CloseUp;
        public void ShowPopup(Control control, Point pos)
        {
            RaiseBeforePopup();
            strip?.Dispose();
            strip = new ContextMenuStrip();
            Fill(strip.Items);
            strip.Closed += (s, e) => CloseUp?.Invoke(this, EventArgs.Empty);
            if (strip.Items.Count > 0) strip.Show(control, pos);
        }
        public void ShowPopup(Point screenPos) { var f = Form.ActiveForm; if (f != null) ShowPopup(f, f.PointToClient(screenPos)); }
        public void HidePopup() { strip?.Close(); }
        void IDXDropDownControl.Show(IDXMenuManager manager, Control control, Point pos) { ShowPopup(control, pos); }
        void IDXDropDownControl.Hide() { HidePopup(); }
    }

    /// <summary>Opens a DXPopupMenu at a point, as the menu manager of a control.</summary>
    public static class MenuManagerHelper
    {
        /// <summary>
        /// The lookAndFeel and manager arguments are ignored here, so the menu is always a plain
        /// ContextMenuStrip; in DevExpress a given menu manager displays the menu with its own
        /// styling.
        /// </summary>
        public static void ShowMenu(DXPopupMenu menu, object lookAndFeel, IDXMenuManager manager, Control control, Point pos) { menu.ShowPopup(control, pos); }
    }
}
