// Stand-in for DevExpress DevExpress.XtraNavBar (NavBarControl: captioned groups of clickable links), built on a WinForms panel.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;

namespace DevExpress.XtraNavBar
{
    public enum LinkSelectionModeType { None, OneInGroup, OneInControl, OneInGroupAndAllowAutoSelect }

    public class NavBarAppearances
    {
        public AppearanceObject Item { get; } = new AppearanceObject();
        public AppearanceObject ItemHotTracked { get; } = new AppearanceObject();
        public AppearanceObject ItemPressed { get; } = new AppearanceObject();
        public AppearanceObject ItemDisabled { get; } = new AppearanceObject();
        public AppearanceObject GroupHeader { get; } = new AppearanceObject();
        public AppearanceObject Background { get; } = new AppearanceObject();
    }
    public class NavPaneOptions { public int ExpandedWidth { get; set; } = 180; public bool ShowOverflowPanel { get; set; } = true; }

    public class NavBarItem : Component
    {
        internal NavBarControl bar;
        public string Name { get; set; } = "";
        public string Caption { get; set; } = "";
        public string Hint { get; set; } = "";
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public object Tag { get; set; }
        public Image SmallImage { get; set; }
        public event NavBarLinkEventHandler LinkClicked, LinkPressed;
        /// <summary>
        /// Both events fire together on the click, LinkPressed first; in DevExpress LinkPressed
        /// comes when the mouse button goes down.
        /// </summary>
        internal void RaiseClicked(NavBarItemLink link) { LinkPressed?.Invoke(this, new NavBarLinkEventArgs(link)); LinkClicked?.Invoke(this, new NavBarLinkEventArgs(link)); }
    }
    public class NavBarItemLink
    {
        public NavBarItemLink(NavBarItem item) { Item = item; }
        public NavBarItem Item { get; }
        public NavBarGroup Group { get; internal set; }
        public string Caption => Item.Caption;
        public bool Enabled => Item.Enabled;
        public bool Visible => Item.Visible;
    }
    public class NavBarLinkEventArgs : EventArgs { public NavBarLinkEventArgs(NavBarItemLink link) { Link = link; } public NavBarItemLink Link { get; } }
    public delegate void NavBarLinkEventHandler(object sender, NavBarLinkEventArgs e);

    public class NavBarItemCollection : Collection<NavBarItem>
    {
        readonly NavBarControl bar;
        internal NavBarItemCollection(NavBarControl bar) { this.bar = bar; }
        public NavBarItem Add() { var i = new NavBarItem(); Add(i); return i; }
        public NavBarItem Add(string caption) { var i = Add(); i.Caption = caption; return i; }
        public void AddRange(NavBarItem[] items) { foreach (var i in items) Add(i); }
        protected override void InsertItem(int index, NavBarItem item) { item.bar = bar; base.InsertItem(index, item); }
    }
    public class NavBarItemLinkCollection : Collection<NavBarItemLink>
    {
        readonly NavBarGroup group;
        internal NavBarItemLinkCollection(NavBarGroup group) { this.group = group; }
        public NavBarItemLink Add(NavBarItem item) { var l = new NavBarItemLink(item); Add(l); return l; }
        public void AddRange(NavBarItemLink[] links) { foreach (var l in links) Add(l); }
        protected override void InsertItem(int index, NavBarItemLink item) { item.Group = group; base.InsertItem(index, item); group.bar?.Relayout(); }
        protected override void ClearItems() { base.ClearItems(); group.bar?.Relayout(); }
    }

    public class NavBarGroup : Component
    {
        internal NavBarControl bar;
        bool expanded = true;
        int selected = -1;
        public NavBarGroup() { ItemLinks = new NavBarItemLinkCollection(this); }
        public NavBarGroup(string caption) : this() { Caption = caption; }
        public string Name { get; set; } = "";
        public string Caption { get => caption; set { caption = value ?? ""; bar?.Relayout(); } }
        string caption = "";
        public bool Expanded { get => expanded; set { expanded = value; bar?.Relayout(); } }
        /// <summary>
        /// Setting Visible on a group, or Visible or Caption on an item, triggers no relayout in
        /// this stub, so the change shows only at the next rebuild; DevExpress updates the control
        /// at once.
        /// </summary>
        public bool Visible { get; set; } = true;
        public NavBarItemLinkCollection ItemLinks { get; }
        public int SelectedLinkIndex { get => selected; set { selected = value; bar?.Invalidate(true); } }
        public NavBarItemLink SelectedLink { get => selected >= 0 && selected < ItemLinks.Count ? ItemLinks[selected] : null; set => SelectedLinkIndex = ItemLinks.IndexOf(value); }
        public object Tag { get; set; }
    }
    public class NavBarGroupCollection : Collection<NavBarGroup>
    {
        readonly NavBarControl bar;
        internal NavBarGroupCollection(NavBarControl bar) { this.bar = bar; }
        public void AddRange(NavBarGroup[] groups) { foreach (var g in groups) Add(g); }
        public NavBarGroup Add() { var g = new NavBarGroup(); Add(g); return g; }
        protected override void InsertItem(int index, NavBarGroup item) { item.bar = bar; base.InsertItem(index, item); bar.Relayout(); }
    }

    /// <summary>Groups with a header each, and under an expanded header its links as link labels.</summary>
    public class NavBarControl : Panel, ISupportInitialize
    {
        int updateLock;
        public NavBarControl() { Groups = new NavBarGroupCollection(this); Items = new NavBarItemCollection(this); AutoScroll = true; BackColor = SystemColors.Window; }
        public NavBarGroupCollection Groups { get; }
        public NavBarItemCollection Items { get; }
        /// <summary>
        /// ActiveGroup is only stored in this stub and changes nothing shown, unlike DevExpress,
        /// where it picks the group displayed in side-bar and navigation-pane views.
        /// </summary>
        public NavBarGroup ActiveGroup { get; set; }
        public NavBarAppearances Appearance { get; } = new NavBarAppearances();
        public NavPaneOptions OptionsNavPane { get; } = new NavPaneOptions();
        public LinkSelectionModeType LinkSelectionMode { get; set; }
        public DefaultBoolean AllowHorizontalResizing { get; set; }
        public bool ExplorerBarShowGroupButtons { get; set; } = true;
        public NavBarItemLink SelectedLink { get; private set; }
        public event ViewInfo.CustomDrawNavBarElementEventHandler CustomDrawLink;
        public event NavBarLinkEventHandler LinkClicked, SelectedLinkChanged;
        public void BeginUpdate() => updateLock++;
        public void EndUpdate() { if (updateLock > 0 && --updateLock == 0) Relayout(); }
        public void BeginInit() => updateLock++;
        public void EndInit() => EndUpdate();

        /// <summary>
        /// Every change clears and rebuilds all child controls: a bold Label for each visible group
        /// header and a LinkItemLabel for each visible link of an expanded group, stacked from y =
        /// 2. DevExpress draws groups and links itself, without child controls.
        /// </summary>
        internal void Relayout()
        {
            if (updateLock > 0) return;
            SuspendLayout();
            Controls.Clear();
            int y = 2;
            foreach (var g in Groups.Where(x => x.Visible))
            {
                var header = new Label { Text = g.Caption, Font = Appearance.GroupHeader.Options.UseFont ? Appearance.GroupHeader.Font : new Font(Font, FontStyle.Bold), BackColor = SystemColors.ControlLight, Location = new Point(0, y), Width = ClientSize.Width, Height = 22, TextAlign = ContentAlignment.MiddleLeft, Anchor = AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Top, Tag = g };
                var grp = g;
                header.Click += (s, e) => { if (ExplorerBarShowGroupButtons) grp.Expanded = !grp.Expanded; };
                Controls.Add(header);
                y += header.Height + 2;
                if (!g.Expanded) continue;
                foreach (var link in g.ItemLinks.Where(l => l.Visible))
                {
                    var lbl = new LinkItemLabel(this, link) { Location = new Point(10, y), Width = ClientSize.Width - 12, Height = 20, Anchor = AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Top };
                    Controls.Add(lbl);
                    y += lbl.Height;
                }
                y += 4;
            }
            ResumeLayout();
        }

        internal void ClickLink(NavBarItemLink link)
        {
            if (!link.Enabled) return;
            if (LinkSelectionMode == LinkSelectionModeType.OneInGroup || LinkSelectionMode == LinkSelectionModeType.OneInGroupAndAllowAutoSelect) link.Group.SelectedLink = link;
            else if (LinkSelectionMode == LinkSelectionModeType.OneInControl) { foreach (var g in Groups) g.SelectedLinkIndex = -1; link.Group.SelectedLink = link; }
            SelectedLink = link;
            link.Item.RaiseClicked(link);
            LinkClicked?.Invoke(this, new NavBarLinkEventArgs(link));
            // SelectedLinkChanged fires on every enabled click here, even when the same link is
            // clicked again; DevExpress raises it only when the selection actually changes.
            SelectedLinkChanged?.Invoke(this, new NavBarLinkEventArgs(link));
            Invalidate(true);
        }
        internal bool RaiseCustomDrawLink(ViewInfo.CustomDrawNavBarElementEventArgs e) { CustomDrawLink?.Invoke(this, e); return e.Handled; }

        /// <summary>One link: caption, bold when it is its group's selected link, hot-tracked under the mouse.</summary>
        sealed class LinkItemLabel : Label
        {
            readonly NavBarControl bar; readonly NavBarItemLink link; bool hot;
            public LinkItemLabel(NavBarControl bar, NavBarItemLink link) { this.bar = bar; this.link = link; Text = link.Caption; Enabled = link.Enabled; Cursor = Cursors.Hand; TextAlign = ContentAlignment.MiddleLeft; new ToolTip().SetToolTip(this, link.Item.Hint); }
            protected override void OnMouseEnter(EventArgs e) { hot = true; Invalidate(); base.OnMouseEnter(e); }
            protected override void OnMouseLeave(EventArgs e) { hot = false; Invalidate(); base.OnMouseLeave(e); }
            protected override void OnClick(EventArgs e) { base.OnClick(e); bar.ClickLink(link); }
            protected override void OnPaint(PaintEventArgs e)
            {
                using (var cache = new GraphicsCache(e.Graphics))
                {
                    bool selected = link.Group.SelectedLink == link;
                    var ap = new AppearanceObject(selected ? bar.Appearance.ItemPressed : hot ? bar.Appearance.ItemHotTracked : bar.Appearance.Item);
                    var args = new ViewInfo.CustomDrawNavBarElementEventArgs(cache, ClientRectangle, ap, link);
                    if (bar.RaiseCustomDrawLink(args)) return;
                    var font = ap.Options.UseFont ? ap.Font : selected ? new Font(Font, FontStyle.Bold) : hot ? new Font(Font, FontStyle.Underline) : Font;
                    TextRenderer.DrawText(e.Graphics, Text, font, ClientRectangle, Enabled ? (ap.Options.UseForeColor ? ap.ForeColor : SystemColors.HotTrack) : SystemColors.GrayText, TextFormatFlags.VerticalCenter | TextFormatFlags.Left | TextFormatFlags.EndEllipsis);
                }
            }
        }
    }
}

namespace DevExpress.XtraNavBar.ViewInfo
{
    public class CustomDrawNavBarElementEventArgs : DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs
    {
        public CustomDrawNavBarElementEventArgs(GraphicsCache cache, Rectangle bounds, AppearanceObject appearance, NavBarItemLink link) : base(cache, bounds, appearance) { Link = link; Caption = link?.Caption; }
        public NavBarItemLink Link { get; }
        public string Caption { get; set; }
    }
    public delegate void CustomDrawNavBarElementEventHandler(object sender, CustomDrawNavBarElementEventArgs e);
}
