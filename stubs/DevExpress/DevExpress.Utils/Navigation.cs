// Stand-in for DevExpress DevExpress.XtraBars.Navigation (navigation pane with pages that collapses to a strip of page buttons).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.XtraBars.Navigation
{
    public enum NavigationPaneState { Default, Collapsed, Expanded, Regular }

    public class StateChangedEventArgs : EventArgs
    {
        public StateChangedEventArgs(NavigationPaneState oldState, NavigationPaneState state) { OldState = oldState; State = state; }
        public NavigationPaneState OldState { get; }
        public NavigationPaneState State { get; }
    }
    public delegate void StateChangedEventHandler(object sender, StateChangedEventArgs e);

    public class NavigationPageBase : XtraEditors.PanelControl
    {
        string caption;
        public NavigationPageBase() { BorderStyle = XtraEditors.Controls.BorderStyles.NoBorder; }
        public string Caption { get => caption ?? Text; set { caption = value; Parent?.Invalidate(); } }
    }
    public class NavigationPage : NavigationPageBase { }

    public class NavigationPageProperties
    {
        /// <summary>
        /// Stored only: this stub draws no collapse or expand buttons, whereas DevExpress shows
        /// them in the page header when these are true.
        /// </summary>
        public bool ShowCollapseButton { get; set; } = true;
        public bool ShowExpandButton { get; set; } = true;
    }

    public class NavigationPageCollection : List<NavigationPageBase>
    {
        readonly NavigationPane owner;
        internal NavigationPageCollection(NavigationPane o) { owner = o; }
        public new void Add(NavigationPageBase p) { if (!Contains(p)) base.Add(p); if (p.Parent != owner) owner.Controls.Add(p); owner.PerformLayout(); }
        public void AddRange(NavigationPageBase[] pages) { foreach (var p in pages) Add(p); }
    }

    /// <summary>A pane of pages with a strip of page buttons; collapsed it shows only the strip, a button click opens it to RegularSize.</summary>
    public class NavigationPane : XtraEditors.BaseControl
    {
        NavigationPaneState state = NavigationPaneState.Regular;
        NavigationPageBase selected;
        Size regular = new Size(200, 300);
        const int Strip = 27;
        public NavigationPane()
        {
            Pages = new NavigationPageCollection(this);
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint, true);
        }
        public NavigationPageCollection Pages { get; }
        public NavigationPageProperties PageProperties { get; } = new NavigationPageProperties();
        public Orientation ItemOrientation { get; set; } = Orientation.Vertical;
        public event StateChangedEventHandler StateChanged;
        public Size RegularSize { get => regular; set { regular = value; if (state != NavigationPaneState.Collapsed) ApplyState(); } }
        public NavigationPageBase SelectedPage { get => selected; set { selected = value; PerformLayout(); Invalidate(); } }
        public NavigationPaneState State
        {
            get => state;
            set { if (state == value) return; var old = state; state = value; ApplyState(); StateChanged?.Invoke(this, new StateChangedEventArgs(old, value)); }
        }
        void ApplyState()
        {
            bool horizontal = Dock == DockStyle.Left || Dock == DockStyle.Right || Dock == DockStyle.None;
            int extent = state == NavigationPaneState.Collapsed ? Strip : regular.Width;
            if (horizontal) Width = extent; else Height = state == NavigationPaneState.Collapsed ? Strip : regular.Height;
            PerformLayout(); Invalidate();
        }
        protected override void OnControlAdded(ControlEventArgs e) { base.OnControlAdded(e); if (e.Control is NavigationPageBase p && !Pages.Contains(p)) Pages.Add(p); if (selected == null) selected = e.Control as NavigationPageBase; }
        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            foreach (var p in Pages)
            {
                bool show = p == selected && state != NavigationPaneState.Collapsed;
                p.Visible = show;
                if (show) p.Bounds = Dock == DockStyle.Left ? new Rectangle(0, 0, Width - Strip, Height) : new Rectangle(Strip, 0, Math.Max(0, Width - Strip), Height);
            }
        }
        Rectangle StripRect => Dock == DockStyle.Left ? new Rectangle(Width - Strip, 0, Strip, Height) : new Rectangle(0, 0, Strip, Height);
        Rectangle ButtonRect(int i) { var s = StripRect; int h = Math.Max(60, TextRenderer.MeasureText(Pages[i].Caption ?? "", Font).Width + 16); return new Rectangle(s.X, s.Y + 2 + i * (h + 2), s.Width, h); }
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            e.Graphics.Clear(SystemColors.Control);
            var s = StripRect;
            e.Graphics.DrawLine(SystemPens.ControlDark, Dock == DockStyle.Left ? s.X : s.Right - 1, 0, Dock == DockStyle.Left ? s.X : s.Right - 1, Height);
            for (int i = 0; i < Pages.Count; i++)
            {
                var r = ButtonRect(i);
                if (Pages[i] == selected && state != NavigationPaneState.Collapsed) e.Graphics.FillRectangle(SystemBrushes.ControlLight, r);
                var st = e.Graphics.Save();
                e.Graphics.TranslateTransform(r.X + r.Width / 2f + Font.Height / 2f, r.Y + 8);
                e.Graphics.RotateTransform(90);
                e.Graphics.DrawString(Pages[i].Caption ?? "", Font, SystemBrushes.ControlText, 0, 0);
                e.Graphics.Restore(st);
            }
        }
        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            for (int i = 0; i < Pages.Count; i++)
            {
                if (!ButtonRect(i).Contains(e.Location)) continue;
                if (Pages[i] == selected && state != NavigationPaneState.Collapsed) State = NavigationPaneState.Collapsed;
                else { SelectedPage = Pages[i]; State = NavigationPaneState.Regular; }
                return;
            }
        }
    }
}

namespace DevExpress.XtraBars.Docking
{
    /// <summary>Marks the namespace, which a caller imports without using any of its types.</summary>
    internal static class NamespaceMarker { }
}

namespace DevExpress.Utils.Extensions
{
    /// <summary>Marks the namespace, which a caller imports without using any of its types.</summary>
    internal static class NamespaceMarker { }
    public static class RectangleFExtensions
    {
        /// <summary>The rectangle rounded to whole pixels.</summary>
        public static System.Drawing.Rectangle ToRectangle(this System.Drawing.RectangleF r) => System.Drawing.Rectangle.Round(r);
    }
}
