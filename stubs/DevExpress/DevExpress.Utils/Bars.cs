// Stand-in for DevExpress DevExpress.XtraBars (bar manager, bar items, popup menus, Docking2010 header-button events), built on WinForms ContextMenuStrip.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;

namespace DevExpress.XtraBars
{
    public enum BarItemVisibility { Always, Never, OnlyInCustomizing, OnlyInRuntime }
    public enum BarDockStyle { None, Left, Top, Right, Bottom, Standalone }
    [Flags] public enum BarCanDockStyle { None = 0, Floating = 1, Left = 2, Top = 4, Right = 8, Bottom = 16, Standalone = 32, All = 63 }
    public enum BarItemPaintStyle { Standard, Caption, CaptionInMenu, CaptionGlyph }
    public enum BarButtonStyle { Default, DropDown, Check, CheckDropDown }

    public class BarItemImageOptions : ImageCollectionImageOptions { }

    public class ItemClickEventArgs : EventArgs
    {
        public ItemClickEventArgs(BarItem item, BarItemLink link) { Item = item; Link = link; }
        public BarItem Item { get; }
        public BarItemLink Link { get; }
    }
    public delegate void ItemClickEventHandler(object sender, ItemClickEventArgs e);

    public class PopupCancelEventArgs : CancelEventArgs
    {
        public PopupCancelEventArgs(PopupMenu menu) { Menu = menu; }
        public PopupMenu Menu { get; }
    }
    public delegate void PopupCancelEventHandler(object sender, PopupCancelEventArgs e);

    /// <summary>A command of a bar manager; links show it in menus.</summary>
    public class BarItem : Component
    {
        string caption = "";
        public BarItem() { }
        public BarManager Manager { get; set; }
        public string Caption { get => caption; set => caption = value ?? ""; }
        public string Description { get; set; }
        public string Hint { get; set; }
        public SuperToolTip SuperTip { get; set; }
        public bool Enabled { get; set; } = true;
        public BarItemVisibility Visibility { get; set; }
        public object Tag { get; set; }
        public string Name { get; set; }
        public int Id { get; set; }
        public Keys ItemShortcut { get; set; }
        public string ShortcutKeyDisplayString { get; set; }
        public BarItemPaintStyle PaintStyle { get; set; }
        public BarItemImageOptions ImageOptions { get; } = new BarItemImageOptions();
        public Image Glyph { get => ImageOptions.Image; set => ImageOptions.Image = value; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public event ItemClickEventHandler ItemClick;
        public void PerformClick() { OnClick(null); }
        protected internal virtual void OnClick(BarItemLink link)
        {
            var e = new ItemClickEventArgs(this, link);
            if (Manager != null) Manager.PressedLink = link;
            try { ItemClick?.Invoke(this, e); Manager?.RaiseItemClick(e); }
            finally { if (Manager != null) Manager.PressedLink = null; }
        }
        /// <summary>A disposed item leaves its manager's items.</summary>
        protected override void Dispose(bool disposing) { if (disposing) Manager?.Items.Remove(this); base.Dispose(disposing); }
        protected internal virtual BarItemLink CreateLink() => new BarItemLink(this);
        /// <summary>Makes the WinForms menu entry that shows a link of this item.</summary>
        protected internal virtual ToolStripItem CreateStripItem(BarItemLink link)
        {
            var mi = new ToolStripMenuItem(link.Caption) { Enabled = Enabled, Image = ImageOptions.GetImage(), ToolTipText = Hint ?? SuperTip?.ToString(), Tag = link };
            if (ItemShortcut != Keys.None) mi.ShortcutKeys = ItemShortcut;
            mi.Click += (s, e) => OnClick(link);
            return mi;
        }
    }

    public class BarButtonItem : BarItem
    {
        public BarButtonItem() { }
        public BarButtonItem(BarManager manager, string caption) { Manager = manager; Caption = caption; manager?.Items.Add(this); }
        public BarButtonItem(BarManager manager, string caption, int imageIndex) : this(manager, caption) { ImageOptions.ImageIndex = imageIndex; }
        public BarButtonStyle ButtonStyle { get; set; }
        public int GroupIndex { get; set; }
        public bool AllowAllUp { get; set; }
        public bool Down { get; set; }
        public Control DropDownControl { get; set; }
        public bool ActAsDropDown { get; set; }
        protected internal override BarItemLink CreateLink() => new BarButtonItemLink(this);
        protected internal override ToolStripItem CreateStripItem(BarItemLink link)
        {
            var mi = (ToolStripMenuItem)base.CreateStripItem(link);
            if (ButtonStyle == BarButtonStyle.Check) mi.Checked = Down;
            return mi;
        }
        protected internal override void OnClick(BarItemLink link)
        {
            if (ButtonStyle == BarButtonStyle.Check) Down = AllowAllUp || GroupIndex == 0 ? !Down : true;
            base.OnClick(link);
        }
    }

    public class BarCheckItem : BarItem
    {
        bool check;
        public BarCheckItem() { }
        public BarCheckItem(BarManager manager) { Manager = manager; manager?.Items.Add(this); }
        public BarCheckItem(BarManager manager, bool check) : this(manager) { this.check = check; }
        public event ItemClickEventHandler CheckedChanged;
        public int GroupIndex { get; set; }
        public CheckBoxVisibility CheckBoxVisibility { get; set; }
        public bool Checked
        {
            get => check;
            set { if (check == value) return; check = value; CheckedChanged?.Invoke(this, new ItemClickEventArgs(this, null)); }
        }
        protected internal override ToolStripItem CreateStripItem(BarItemLink link) { var mi = (ToolStripMenuItem)base.CreateStripItem(link); mi.Checked = check; return mi; }
        protected internal override void OnClick(BarItemLink link) { Checked = GroupIndex > 0 ? true : !check; base.OnClick(link); }
    }
    public enum CheckBoxVisibility { None, BeforeText, AfterText }

    public class BarHeaderItem : BarItem
    {
        public BarHeaderItem() { }
        public MultiColumnSettings MultiColumn { get; } = new MultiColumnSettings();
        protected internal override BarItemLink CreateLink() => new BarHeaderItemLink(this);
        protected internal override ToolStripItem CreateStripItem(BarItemLink link) => new ToolStripLabel(link.Caption) { Font = new Font(Control.DefaultFont, FontStyle.Bold), Tag = link };
    }
    public class MultiColumnSettings { public DefaultBoolean UseMultiColumn { get; set; } public int ColumnCount { get; set; } }

    /// <summary>An item that holds links of other items (a submenu, or a group spliced into the menu).</summary>
    public class BarCustomContainerItem : BarItem
    {
        public BarCustomContainerItem() { ItemLinks = new BarItemLinkCollection(this); }
        public BarItemLinkCollection ItemLinks { get; }
        public BarItemLinkCollection LinksPersistInfo => ItemLinks;
        public event EventHandler Popup;
        public event EventHandler CloseUp;
        protected internal void RaisePopup() => Popup?.Invoke(this, EventArgs.Empty);
        protected internal void RaiseCloseUp() => CloseUp?.Invoke(this, EventArgs.Empty);
        public BarItemLink AddItem(BarItem item) => ItemLinks.Add(item);
        public void AddItems(BarItem[] items) { foreach (var i in items) ItemLinks.Add(i); }
        public BarItemLink InsertItem(BarItemLink before, BarItem item) => ItemLinks.Insert(before, item);
        public void ClearLinks() => ItemLinks.Clear();
        /// <summary>
        /// BeginUpdate and EndUpdate do nothing in this stub, so link changes take effect at once;
        /// in DevExpress, these calls batch changes until EndUpdate.
        /// </summary>
        public void BeginUpdate() { }
        public void EndUpdate() { }
    }

    public class BarSubItem : BarLinkContainerItem
    {
        public BarSubItem() { }
        public BarSubItem(BarManager manager, string caption) { Manager = manager; Caption = caption; manager?.Items.Add(this); }
        public MenuAppearance MenuAppearance { get; } = new MenuAppearance();
        protected internal override BarItemLink CreateLink() => new BarSubItemLink(this);
        protected internal override ToolStripItem CreateStripItem(BarItemLink link)
        {
            var mi = new ToolStripMenuItem(link.Caption) { Enabled = Enabled, Image = ImageOptions.GetImage(), Tag = link };
            mi.DropDownItems.Add(new ToolStripSeparator());
            mi.DropDownOpening += (s, e) => { RaisePopup(); PopupMenu.Fill(mi.DropDownItems, ItemLinks); };
            mi.DropDownClosed += (s, e) => RaiseCloseUp();
            return mi;
        }
    }
    public class MenuAppearance { public AppearanceObject HeaderItemAppearance { get; } = new AppearanceObject(); }

    /// <summary>A group of links shown in place in the menu that holds it.</summary>
    public class BarLinkContainerItem : BarCustomContainerItem
    {
        public BarLinkContainerItem() { }
    }

    /// <summary>One appearance of an item in a menu.</summary>
    public class BarItemLink
    {
        string caption;
        public BarItemLink(BarItem item) { Item = item; }
        public BarItem Item { get; }
        public BarItemLinkCollection Links { get; internal set; }
        public string Caption { get => caption ?? Item.Caption; set => caption = value; }
        public bool BeginGroup { get; set; }
        public bool Visible { get; set; } = true;
        public bool Enabled => Item.Enabled;
        public object Data { get; set; }
        /// <summary>The mnemonic letter of the caption (the character after a single '&amp;'), or ChrW(0).</summary>
        public char Accelerator
        {
            get
            {
                var t = Caption ?? "";
                for (int i = 0; i < t.Length - 1; i++)
                {
                    if (t[i] != '&') continue;
                    if (t[i + 1] == '&') { i++; continue; }
                    return char.ToUpperInvariant(t[i + 1]);
                }
                return '\0';
            }
        }
        internal bool Shown => Visible && Item.Visibility != BarItemVisibility.Never && Item.Visibility != BarItemVisibility.OnlyInCustomizing;
    }
    public class BarButtonItemLink : BarItemLink { public BarButtonItemLink(BarItem item) : base(item) { } }
    public class BarHeaderItemLink : BarItemLink { public BarHeaderItemLink(BarItem item) : base(item) { } }
    public class BarSubItemLink : BarItemLink
    {
        public BarSubItemLink(BarItem item) : base(item) { }
        public BarItemLinkReadOnlyCollection VisibleLinks
        {
            get { var l = new List<BarItemLink>(); foreach (var k in ((BarSubItem)Item).ItemLinks) if (k.Shown) l.Add(k); return new BarItemLinkReadOnlyCollection(l); }
        }
    }

    /// <summary>A list of links (the editable BarItemLinkCollection derives from it, as in DevExpress).</summary>
    public class BarItemLinkReadOnlyCollection : List<BarItemLink>
    {
        public BarItemLinkReadOnlyCollection() { }
        public BarItemLinkReadOnlyCollection(IEnumerable<BarItemLink> list) : base(list) { }
    }

    public class BarItemLinkCollection : BarItemLinkReadOnlyCollection
    {
        public BarItemLinkCollection() { }
        public BarItemLinkCollection(object owner) { Owner = owner; }
        public object Owner { get; }
        public BarItemLink Add(BarItem item) { var l = item.CreateLink(); l.Links = this; base.Add(l); return l; }
        public BarItemLink Add(BarItem item, bool beginGroup) { var l = Add(item); l.BeginGroup = beginGroup; return l; }
        public BarItemLink Insert(int index, BarItem item) { var l = item.CreateLink(); l.Links = this; base.Insert(index, l); return l; }
        public BarItemLink Insert(BarItemLink before, BarItem item) { int i = IndexOf(before); return Insert(i < 0 ? Count : i, item); }
        public void AddRange(BarItem[] items) { foreach (var i in items) Add(i); }
        public void Remove(BarItem item) { RemoveAll(l => l.Item == item); }
        public bool Contains(BarItem item) => Exists(l => l.Item == item);
        /// <summary>
        /// BeginUpdate and EndUpdate are empty in this stub; DevExpress uses the pair to defer
        /// layout and repainting of the links until EndUpdate.
        /// </summary>
        public void BeginUpdate() { }
        public void EndUpdate() { }
    }

    public class BarItems : List<BarItem>
    {
        readonly BarManager owner;
        internal BarItems(BarManager o) { owner = o; }
        public new void Add(BarItem i) { i.Manager = owner; if (!Contains(i)) base.Add(i); }
        public void AddRange(BarItem[] items) { foreach (var i in items) Add(i); }
        public BarItem this[string name] { get { foreach (var i in this) if (i.Name == name) return i; return null; } }
    }

    /// <summary>Owns the items and popup menus of a form and shows context menus for its controls.</summary>
    public class BarManager : Component, ISupportInitialize, Utils.Menu.IDXMenuManager
    {
        Control form;
        readonly Dictionary<Control, PopupMenu> contextMenus = new Dictionary<Control, PopupMenu>();
        public BarManager() { Items = new BarItems(this); }
        public BarManager(IContainer container) : this() { container?.Add(this); }
        public BarItems Items { get; }
        /// <summary>
        /// The stub only stores the form; DevExpress attaches the manager's bars and docking to the
        /// form assigned here.
        /// </summary>
        public Control Form { get => form; set => form = value; }
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel(null);
        public BarAndDockingController Controller { get; set; }
        /// <summary>
        /// AllowCustomization, AllowShowToolbarsPopup and MaxItemId are only stored in this stub;
        /// nothing reads them, so they change no behaviour as the DevExpress settings do.
        /// </summary>
        public bool AllowCustomization { get; set; }
        public bool AllowShowToolbarsPopup { get; set; }
        public int MaxItemId { get; set; }
        /// <summary>The link whose click is being handled.</summary>
        public BarItemLink PressedLink { get; internal set; }
        public event ItemClickEventHandler ItemClick;
        public event PopupCancelEventHandler BeforePopup;
        internal void RaiseItemClick(ItemClickEventArgs e) => ItemClick?.Invoke(this, e);
        internal bool RaiseBeforePopup(PopupMenu m) { var e = new PopupCancelEventArgs(m); BeforePopup?.Invoke(this, e); return !e.Cancel; }
        /// <summary>Shows the popup menu when the control is right-clicked.</summary>
        public void SetPopupContextMenu(Control control, PopupMenu menu)
        {
            if (control == null) return;
            if (contextMenus.ContainsKey(control)) { contextMenus[control] = menu; return; }
            contextMenus[control] = menu;
            void Hook(Control c)
            {
                c.MouseUp += (s, e) => { if (e.Button == MouseButtons.Right && contextMenus.TryGetValue(control, out var m) && m != null) m.ShowPopup(this, ((Control)s).PointToScreen(e.Location)); };
                foreach (Control child in c.Controls) Hook(child);
            }
            Hook(control);
            if (control is TextBoxBase tb) tb.ContextMenuStrip = new ContextMenuStrip();
            foreach (Control child in control.Controls) if (child is TextBoxBase ctb) ctb.ContextMenuStrip = new ContextMenuStrip();
        }
        public PopupMenu GetPopupContextMenu(Control control) => control != null && contextMenus.TryGetValue(control, out var m) ? m : null;
        /// <summary>
        /// All five of these methods have empty bodies in this stub; DevExpress uses
        /// BeginInit/EndInit and BeginUpdate/EndUpdate to suspend and then apply initialization and
        /// updates, and ForceInitialize to finish initialization early.
        /// </summary>
        public void BeginInit() { }
        public void EndInit() { }
        public void BeginUpdate() { }
        public void EndUpdate() { }
        public void ForceInitialize() { }
    }

    /// <summary>A popup menu of bar item links, shown as a ContextMenuStrip.</summary>
    public class PopupMenu : Component, Utils.Menu.IDXDropDownControl
    {
        ContextMenuStrip strip;
        public PopupMenu() { ItemLinks = new BarItemLinkCollection(this); }
        public PopupMenu(IContainer container) : this() { container?.Add(this); }
        public PopupMenu(BarManager manager) : this() { Manager = manager; }
        public BarManager Manager { get; set; }
        public BarItemLinkCollection ItemLinks { get; }
        public BarItemLinkCollection LinksPersistInfo => ItemLinks;
        public object Tag { get; set; }
        public string Name { get; set; }
        public string MenuCaption { get; set; }
        public bool ShowCaption { get; set; }
        public bool Visible => strip != null && strip.Visible;
        public event CancelEventHandler BeforePopup;
        public event EventHandler Popup;
        public event EventHandler CloseUp;
        public BarItemLink AddItem(BarItem item) { if (Manager != null && item.Manager == null) Manager.Items.Add(item); return ItemLinks.Add(item); }
        public void AddItems(BarItem[] items) { foreach (var i in items) AddItem(i); }
        public BarItemLink InsertItem(BarItemLink before, BarItem item) => ItemLinks.Insert(before, item);
        public void ClearLinks() => ItemLinks.Clear();
        public void BeginUpdate() { }
        public void EndUpdate() { }
        /// <summary>Fills a WinForms item list from links (link containers are spliced in).</summary>
        internal static void Fill(ToolStripItemCollection target, BarItemLinkCollection links)
        {
            target.Clear();
            foreach (var l in links)
            {
                if (!l.Shown) continue;
                if (l.BeginGroup && target.Count > 0) target.Add(new ToolStripSeparator());
                if (l.Item is BarLinkContainerItem c && !(c is BarSubItem))
                {
                    c.RaisePopup();
                    foreach (var inner in c.ItemLinks) if (inner.Shown) { if (inner.BeginGroup && target.Count > 0) target.Add(new ToolStripSeparator()); target.Add(inner.Item.CreateStripItem(inner)); }
                }
                else target.Add(l.Item.CreateStripItem(l));
            }
        }
        public void ShowPopup(Point screenPoint) => ShowPopup(Manager, screenPoint);
        public void ShowPopup(BarManager manager, Point screenPoint)
        {
            var c = new CancelEventArgs();
            BeforePopup?.Invoke(this, c);
            if (c.Cancel) return;
            if ((manager ?? Manager) != null && !(manager ?? Manager).RaiseBeforePopup(this)) return;
            strip?.Dispose();
            strip = new ContextMenuStrip();
            Fill(strip.Items, ItemLinks);
            strip.Closed += (s, e) => CloseUp?.Invoke(this, EventArgs.Empty);
            if (strip.Items.Count == 0) return;
            Popup?.Invoke(this, EventArgs.Empty);
            strip.Show(screenPoint);
        }
        public void HidePopup() => strip?.Close();
        void Utils.Menu.IDXDropDownControl.Show(Utils.Menu.IDXMenuManager manager, Control control, Point pos) => ShowPopup(manager as BarManager, control.PointToScreen(pos));
        void Utils.Menu.IDXDropDownControl.Hide() => HidePopup();
        protected override void Dispose(bool disposing) { if (disposing) strip?.Dispose(); base.Dispose(disposing); }
    }

    public class BarAndDockingController : Component
    {
        public static BarAndDockingController Default { get; } = new BarAndDockingController();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel(null);
    }
}

namespace DevExpress.XtraBars.MessageFilter
{
    public static class BarManagerHook
    {
        public static bool MouseEventsFiltered { get; private set; }
        /// <summary>Asks bar managers to filter mouse messages of the application.</summary>
        public static void FilterMouseEvents() { MouseEventsFiltered = true; }
    }
}

namespace DevExpress.XtraBars.Docking2010
{
    public enum ButtonStyle { Default, PushButton, CheckButton }

    public class BaseButtonEventArgs : EventArgs
    {
        public BaseButtonEventArgs(XtraEditors.ButtonPanel.IBaseButton button) { Button = button; }
        public XtraEditors.ButtonPanel.IBaseButton Button { get; }
    }
    public delegate void BaseButtonEventHandler(object sender, BaseButtonEventArgs e);
}
