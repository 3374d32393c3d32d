// Stand-in for DevExpress DevExpress.XtraEditors.Popup (the drop-down windows of popup editors), as borderless WinForms forms.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraEditors.Controls;

namespace DevExpress.Utils.Win
{
    /// <summary>An editor with a popup window.</summary>
    public interface IPopupControl
    {
        Form PopupWindow { get; }
    }
}

namespace DevExpress.XtraEditors.Popup
{
    public enum BlobCloseButtonStyle { None, Caption, Glyph }

    /// <summary>A borderless window shown below its editor; it closes when it loses activation.</summary>
    public class PopupBaseForm : Form
    {
        int lockCount;
        public PopupBaseForm(PopupBaseEdit ownerEdit)
        {
            OwnerEdit = ownerEdit;
            FormBorderStyle = FormBorderStyle.None;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.Manual;
            KeyPreview = true;
            BackColor = SystemColors.Window;
            Font = ownerEdit.Font;
        }
        public PopupBaseEdit OwnerEdit { get; }
        internal bool ClosingNow;
        /// <summary>The value the editor takes when the popup closes with acceptance.</summary>
        public virtual object ResultValue => OwnerEdit.EditValue;
        /// <summary>The size the content wants.</summary>
        public virtual Size ContentSize => new Size(Math.Max(OwnerEdit.Width, 120), 160);
        internal virtual void PrepareContent() { }
        /// <summary>The window size for a content size: Properties.PopupFormSize if set, kept at least PopupFormMinSize.</summary>
        public virtual Size CalcFormSize(Size contentSize)
        {
            var p = OwnerEdit.Properties;
            var s = p.PopupFormSize.IsEmpty ? new Size(contentSize.Width + 2, contentSize.Height + 2 + BarHeight) : p.PopupFormSize;
            if (!p.PopupFormMinSize.IsEmpty) s = new Size(Math.Max(s.Width, p.PopupFormMinSize.Width), Math.Max(s.Height, p.PopupFormMinSize.Height));
            return s;
        }
        protected virtual int BarHeight => 0;
        public void BeginUpdate() { lockCount++; SuspendLayout(); }
        public void EndUpdate() { if (lockCount > 0) lockCount--; ResumeLayout(true); Invalidate(); }
        public virtual void ShowPopupForm()
        {
            UpdateControlPositions();
            var owner = OwnerEdit.FindForm();
            if (owner != null) Show(owner); else Show();
            FocusFormControl();
        }
        protected virtual void FocusFormControl() { }
        public void UpdateControlPositions() => UpdateControlPositionsCore();
        protected virtual void UpdateControlPositionsCore() { }
        protected override void OnResize(EventArgs e) { base.OnResize(e); UpdateControlPositions(); }
        protected override void OnDeactivate(EventArgs e) { base.OnDeactivate(e); if (Visible && !ClosingNow) OwnerEdit.ClosePopup(PopupCloseMode.Normal, CloseOnLostFocusAccepts); }
        protected virtual bool CloseOnLostFocusAccepts => false;
        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled) return;
            if (e.KeyCode == Keys.Escape) { OwnerEdit.ClosePopup(PopupCloseMode.Cancel, false); e.Handled = true; }
            else if (e.KeyCode == Keys.Enter) { OwnerEdit.ClosePopup(PopupCloseMode.Normal, true); e.Handled = true; }
        }
        protected override void OnPaint(PaintEventArgs e) { base.OnPaint(e); e.Graphics.DrawRectangle(SystemPens.ControlDark, 0, 0, Width - 1, Height - 1); }
    }

    public class SimplePopupBaseSizeableFormViewInfo
    {
        public Rectangle SizeBarRect { get; internal set; }
        public Rectangle OkButtonRect { get; internal set; }
        public Rectangle CloseButtonRect { get; internal set; }
        public Rectangle ContentRect { get; internal set; }
    }

    /// <summary>A popup with a bottom bar holding OK and Cancel buttons, and a grip that resizes it.
    /// Its controls are, in order: OK button, Cancel button, size grip, content panel.</summary>
    public class PopupBaseSizeableForm : PopupBaseForm
    {
        protected readonly SimpleButton okButton = new SimpleButton { Text = "OK" };
        protected readonly SimpleButton cancelButton = new SimpleButton { Text = "Cancel" };
        readonly Control grip = new Control { Cursor = Cursors.SizeNWSE, Size = new Size(12, 12) };
        protected readonly PanelControl contentPanel = new PanelControl { BorderStyle = BorderStyles.NoBorder };
        readonly SimplePopupBaseSizeableFormViewInfo viewInfo = new SimplePopupBaseSizeableFormViewInfo();
        Point dragStart; Size sizeStart;
        public PopupBaseSizeableForm(PopupBaseEdit ownerEdit) : base(ownerEdit)
        {
            okButton.Click += (s, e) => OwnerEdit.ClosePopup(PopupCloseMode.ButtonClick, true);
            cancelButton.Click += (s, e) => OwnerEdit.ClosePopup(PopupCloseMode.Cancel, false);
            grip.MouseDown += (s, e) => { dragStart = Cursor.Position; sizeStart = Size; grip.Capture = true; };
            grip.MouseMove += (s, e) =>
            {
                if (!grip.Capture) return;
                var p = Cursor.Position;
                var min = OwnerEdit.Properties.PopupFormMinSize;
                Size = new Size(Math.Max(Math.Max(60, min.Width), sizeStart.Width + p.X - dragStart.X), Math.Max(Math.Max(40, min.Height), sizeStart.Height + p.Y - dragStart.Y));
            };
            grip.MouseUp += (s, e) => grip.Capture = false;
            grip.Paint += (s, e) => ControlPaint.DrawSizeGrip(e.Graphics, SystemColors.Control, grip.ClientRectangle);
            Controls.Add(okButton); Controls.Add(cancelButton); Controls.Add(grip); Controls.Add(contentPanel);
        }
        protected virtual bool ShowOkCancel => OwnerEdit.Properties.ShowPopupCloseButton;
        protected bool Sizeable => OwnerEdit.Properties.PopupSizeable;
        protected override int BarHeight => ShowOkCancel || Sizeable ? 28 : 0;
        public SimplePopupBaseSizeableFormViewInfo ViewInfo => viewInfo;
        protected override void UpdateControlPositionsCore()
        {
            int barH = BarHeight;
            viewInfo.SizeBarRect = new Rectangle(0, Height - barH, Width, barH);
            viewInfo.ContentRect = new Rectangle(1, 1, Math.Max(0, Width - 2), Math.Max(0, Height - 2 - barH));
            viewInfo.CloseButtonRect = new Rectangle(Width - 80, Height - barH + 3, 64, 22);
            viewInfo.OkButtonRect = new Rectangle(Width - 148, Height - barH + 3, 64, 22);
            okButton.Visible = cancelButton.Visible = ShowOkCancel;
            grip.Visible = Sizeable && barH > 0;
            okButton.Bounds = viewInfo.OkButtonRect; cancelButton.Bounds = viewInfo.CloseButtonRect;
            grip.Location = new Point(Width - 13, Height - 13);
            contentPanel.Bounds = viewInfo.ContentRect;
        }
    }

    /// <summary>The popup of a PopupContainerEdit: its content panel hosts the editor's PopupContainerControl.</summary>
    public class PopupContainerForm : PopupBaseSizeableForm
    {
        Control host;
        Control oldParent;
        public PopupContainerForm(PopupContainerEdit ownerEdit) : base(ownerEdit) { }
        public new PopupContainerEdit OwnerEdit => (PopupContainerEdit)base.OwnerEdit;
        protected override bool ShowOkCancel => false;
        protected virtual Control CreateContent() => OwnerEdit.Properties.PopupControl;
        public override object ResultValue => OwnerEdit.Properties.RaiseQueryResultValue(OwnerEdit, OwnerEdit.EditValue);
        public override Size ContentSize { get { var c = CreateContent(); return c == null ? base.ContentSize : new Size(Math.Max(c.Width, OwnerEdit.Width), c.Height); } }
        internal override void PrepareContent()
        {
            host = CreateContent();
            if (host == null || contentPanel.Controls.Contains(host)) return;
            oldParent = host.Parent;
            if (host is PopupContainerControl pc) pc.OwnerEdit = OwnerEdit;
            contentPanel.Controls.Add(host);
            host.Dock = DockStyle.Fill;
            host.Visible = true;
        }
        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            if (!Visible && host != null && host == OwnerEdit.Properties.PopupControl && contentPanel.Controls.Contains(host))
            {
                // Give the shared container control back to where it came from.
                contentPanel.Controls.Remove(host); host.Visible = false; host.Dock = DockStyle.None;
                if (oldParent != null && !oldParent.IsDisposed) oldParent.Controls.Add(host);
            }
        }
        protected override void Dispose(bool disposing)
        {
            if (disposing && host != null && host == OwnerEdit.Properties.PopupControl && contentPanel.Controls.Contains(host)) contentPanel.Controls.Remove(host);
            base.Dispose(disposing);
        }
    }

    /// <summary>The popup of a CheckedComboBoxEdit: a check list (with "select all") of copies of the items, and OK/Cancel.</summary>
    public class CheckedPopupContainerForm : PopupContainerForm
    {
        readonly CheckedListBoxControl list = new CheckedListBoxControl { CheckOnClick = true, BorderStyle = BorderStyles.NoBorder };
        bool filling;
        public CheckedPopupContainerForm(CheckedComboBoxEdit ownerEdit) : base(ownerEdit)
        {
            okButton.Text = "OK";
            list.ItemCheck += (s, e) => { if (!filling) OnItemCheck(e.Index); };
            list.DrawItem += (s, e) => { if (OwnerEdit.Properties.HasDrawListBoxItem) OwnerEdit.Properties.RaiseDrawListBoxItem(OwnerEdit, e); };
            if (ownerEdit.Properties.PopupWidthMode == PopupWidthMode.UseEditorWidth) MaximumSize = new Size(ownerEdit.Width, 0);
        }
        public new CheckedComboBoxEdit OwnerEdit => (CheckedComboBoxEdit)base.OwnerEdit;
        public CheckedListBoxControl CheckedListBox => list;
        protected override bool ShowOkCancel => OwnerEdit.Properties.ShowButtons;
        protected override Control CreateContent() => OwnerEdit.Properties.PopupControl ?? (Control)list;
        protected override bool CloseOnLostFocusAccepts => !ShowOkCancel;
        bool HasSelectAll => OwnerEdit.Properties.SelectAllItemVisible && OwnerEdit.Properties.Items.Count > 1;
        int Offset => HasSelectAll ? 1 : 0;
        public override Size ContentSize
        {
            get
            {
                if (OwnerEdit.Properties.PopupControl != null) return base.ContentSize;
                int rows = Math.Max(1, Math.Min(OwnerEdit.Properties.Items.Count + Offset, Math.Max(OwnerEdit.Properties.DropDownRows, 7)));
                return new Size(Math.Max(OwnerEdit.Width, 150), rows * Math.Max(list.ItemHeight, Font.Height + 2) + 4);
            }
        }
        internal override void PrepareContent()
        {
            OwnerEdit.Properties.SetCheckedFromValue(OwnerEdit.EditValue);
            filling = true;
            list.Items.BeginUpdate();
            list.Items.Clear();
            if (HasSelectAll) list.Items.Add(new CheckedListBoxItem(null, OwnerEdit.Properties.SelectAllItemCaption));
            foreach (CheckedListBoxItem i in OwnerEdit.Properties.Items) list.Items.Add(new CheckedListBoxItem(i.Value, i.Description, i.CheckState, i.Enabled));
            list.Items.EndUpdate();
            SyncSelectAll();
            filling = false;
            base.PrepareContent();
        }
        void SyncSelectAll()
        {
            if (!HasSelectAll) return;
            int n = 0, m = list.Items.Count - 1; for (int i = 1; i < list.Items.Count; i++) if (list.Items[i].Checked) n++;
            list.Items[0].CheckState = n == 0 ? CheckState.Unchecked : n == m ? CheckState.Checked : CheckState.Indeterminate;
        }
        void OnItemCheck(int index)
        {
            filling = true;
            if (HasSelectAll && index == 0)
            {
                bool all = list.Items[0].CheckState == CheckState.Checked;
                for (int i = 1; i < list.Items.Count; i++) if (list.Items[i].Enabled) list.Items[i].Checked = all;
            }
            SyncSelectAll();
            filling = false;
            if (!ShowOkCancel) OwnerEdit.EditValue = ValueFromList();
        }
        /// <summary>The edit value for the list's check states.</summary>
        object ValueFromList()
        {
            var items = OwnerEdit.Properties.Items;
            var saved = new List<CheckState>();
            foreach (CheckedListBoxItem i in items) saved.Add(i.CheckState);
            for (int i = 0; i < items.Count && i + Offset < list.Items.Count; i++) items[i].CheckState = list.Items[i + Offset].CheckState;
            var v = OwnerEdit.Properties.GetCheckedItemsValue();
            for (int i = 0; i < items.Count; i++) items[i].CheckState = saved[i];
            return v;
        }
        public override object ResultValue => OwnerEdit.Properties.PopupControl != null ? base.ResultValue : ValueFromList();
        protected override void FocusFormControl() => list.Focus();
    }

    /// <summary>The popup of a combo box or lookup: a list of the items.</summary>
    public class PopupListBoxForm : PopupBaseForm
    {
        readonly ListBox list = new ListBox { BorderStyle = BorderStyle.None, IntegralHeight = false };
        readonly List<object> values = new List<object>();
        public PopupListBoxForm(PopupBaseEdit ownerEdit) : base(ownerEdit)
        {
            Controls.Add(list);
            list.Dock = DockStyle.Fill;
            list.MouseClick += (s, e) => { if (list.IndexFromPoint(e.Location) >= 0) OwnerEdit.ClosePopup(PopupCloseMode.Normal, true); };
            if (ownerEdit is ComboBoxEdit cb && cb.Properties.HasDrawItem)
            {
                list.DrawMode = DrawMode.OwnerDrawFixed;
                list.DrawItem += (s, e) =>
                {
                    if (e.Index < 0) return;
                    var a = new Utils.AppearanceObject(); a.Font = list.Font;
                    var args = new ListBoxDrawItemEventArgs(e.Graphics, a, e.Bounds, values[e.Index], e.Index, e.State);
                    cb.Properties.RaiseDrawItem(cb, args);
                    if (!args.Handled) args.DefaultDraw();
                };
            }
            Padding = new Padding(1);
        }
        public override object ResultValue => list.SelectedIndex < 0 ? OwnerEdit.EditValue : values[list.SelectedIndex];
        internal override void PrepareContent()
        {
            values.Clear(); list.Items.Clear();
            int sel = -1;
            if (OwnerEdit is ComboBoxEdit c)
            {
                foreach (var i in c.Properties.Items) { values.Add(i); list.Items.Add(c.Properties.GetItemDisplayText(i)); }
                sel = c.SelectedIndex;
                if (c.Properties.DropDownItemHeight > 0) list.ItemHeight = c.Properties.DropDownItemHeight;
            }
            else if (OwnerEdit is LookUpEdit l)
            {
                foreach (var r in l.Properties.Rows) { values.Add(l.Properties.GetRowValue(r)); list.Items.Add(l.Properties.GetRowDisplayText(r)); }
                sel = l.ItemIndex;
            }
            list.SelectedIndex = sel;
        }
        public override Size ContentSize
        {
            get
            {
                int rows = OwnerEdit is ComboBoxEdit c ? c.Properties.DropDownRows : OwnerEdit is LookUpEdit l ? l.Properties.DropDownRows : 7;
                rows = Math.Max(1, Math.Min(rows, Math.Max(1, values.Count)));
                return new Size(Math.Max(OwnerEdit.Width, 60), rows * list.ItemHeight + 2);
            }
        }
        protected override void FocusFormControl() => list.Focus();
    }

    /// <summary>The popup of a lookup editor.</summary>
    public class PopupLookUpEditForm : PopupListBoxForm
    {
        public PopupLookUpEditForm(LookUpEdit ownerEdit) : base(ownerEdit) { }
        public BlobCloseButtonStyle CloseButtonStyle { get; set; }
    }

    /// <summary>The popup of a color editor: a palette of colors, the automatic color and "More Colors...".</summary>
    public class PopupColorForm : PopupBaseForm
    {
        static readonly Color[] Palette =
        {
            Color.White, Color.Silver, Color.Gray, Color.Black, Color.Red, Color.Maroon, Color.Yellow, Color.Olive,
            Color.Lime, Color.Green, Color.Aqua, Color.Teal, Color.Blue, Color.Navy, Color.Fuchsia, Color.Purple,
            Color.Orange, Color.Brown, Color.Pink, Color.Gold, Color.SkyBlue, Color.SteelBlue, Color.LightGreen, Color.DarkGreen,
            Color.LightGray, Color.DimGray, Color.Coral, Color.Crimson, Color.Khaki, Color.Indigo, Color.Violet, Color.Tan
        };
        Color result;
        readonly Size content;
        public PopupColorForm(ColorEdit ownerEdit) : base(ownerEdit)
        {
            result = ownerEdit.Color;
            // This stub puts the automatic button, every color swatch and More Colors... in one
            // flowing panel; in DevExpress, the ColorEdit dropdown instead shows its colors on
            // separate Custom, Web and System tab pages.
            var flow = new FlowLayoutPanel { Dock = DockStyle.Fill, Padding = new Padding(3) };
            var auto = new Button { Text = ownerEdit.Properties.AutomaticColorButtonCaption, Width = 8 * 22, Height = 22 };
            auto.Click += (s, e) => Pick(ownerEdit.Properties.AutomaticColor);
            flow.Controls.Add(auto);
            flow.SetFlowBreak(auto, true);
            var colors = new List<Color>(Palette);
            if (ownerEdit.Properties.ShowWebColors) foreach (KnownColor k in Enum.GetValues(typeof(KnownColor))) { var c = Color.FromKnownColor(k); if (!c.IsSystemColor && c.A == 255 && !colors.Contains(c) && colors.Count < 80) colors.Add(c); }
            if (ownerEdit.Properties.ShowSystemColors) foreach (KnownColor k in Enum.GetValues(typeof(KnownColor))) { var c = Color.FromKnownColor(k); if (c.IsSystemColor && colors.Count < 112) colors.Add(c); }
            foreach (var c in colors)
            {
                var sw = new Button { BackColor = c, Size = new Size(18, 18), FlatStyle = FlatStyle.Flat, Margin = new Padding(2), Tag = c };
                sw.Click += (s, e) => Pick((Color)((Button)s).Tag);
                flow.Controls.Add(sw);
            }
            var more = new Button { Text = "More Colors...", Width = 8 * 22, Height = 22 };
            more.Click += (s, e) =>
            {
                ClosingNow = true;
                Color picked; bool okd;
                if (ownerEdit is ColorPickEdit pick)
                {
                    using (var dlg = new ColorPick.Picker.FrmColorPicker(result.IsEmpty ? Color.Black : result, pick.Properties.ColorDialogOptions.AllowTransparency))
                    {
                        pick.Properties.RaiseColorPickDialogShowing(dlg);
                        okd = dlg.ShowDialog(ownerEdit.FindForm()) == DialogResult.OK; picked = dlg.Color;
                    }
                }
                else
                    using (var dlg = new ColorDialog { Color = result.IsEmpty ? Color.Black : result, FullOpen = true })
                    { okd = dlg.ShowDialog(ownerEdit.FindForm()) == DialogResult.OK; picked = dlg.Color; }
                ClosingNow = false;
                if (okd) Pick(picked); else ownerEdit.ClosePopup(PopupCloseMode.Cancel, false);
            };
            flow.Controls.Add(more);
            Controls.Add(flow);
            int rows = (colors.Count + 7) / 8;
            content = new Size(8 * 22 + 8, rows * 22 + 2 * 28 + 8);
        }
        void Pick(Color c) { result = c; OwnerEdit.ClosePopup(PopupCloseMode.Normal, true); }
        public override object ResultValue => result;
        public override Size ContentSize => content;
    }
}
