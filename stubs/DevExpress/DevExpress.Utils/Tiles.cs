// Stand-in for DevExpress tile items (DevExpress.XtraEditors.Tile*) and DevExpress.XtraBars.Navigation.TileBar: a painted strip of selectable tiles.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraEditors
{
    public enum TileItemContentAlignment { Default, TopLeft, TopCenter, TopRight, MiddleLeft, MiddleCenter, MiddleRight, BottomLeft, BottomCenter, BottomRight, Manual }
    public enum TileItemBorderVisibility { Auto, Always, Never }
    public enum TileItemSize { Default, Small, Medium, Wide, Large }
    public enum TileControlImageToTextAlignment { None, Left, Top, Right, Bottom }
    public enum TileControlScrollMode { Default, None, ScrollBar, ScrollButtons }

    public class TileItemElement
    {
        public string Text { get; set; }
        public Image Image { get => ImageOptions.Image; set => ImageOptions.Image = value; }
        public Size ImageSize { get => ImageOptions.SvgImageSize; set => ImageOptions.SvgImageSize = value; }
        public ImageCollectionImageOptions ImageOptions { get; } = new ImageCollectionImageOptions();
        public TileItemContentAlignment ImageAlignment { get; set; }
        public TileItemContentAlignment TextAlignment { get; set; }
        public TileControlImageToTextAlignment ImageToTextAlignment { get; set; }
        public int ImageToTextIndent { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        internal Image GetImage() { var i = ImageOptions.GetImage(); return i; }
    }
    public class TileItemElementCollection : List<TileItemElement> { }

    public class TileItem
    {
        bool enabled = true;
        public TileItemElementCollection Elements { get; } = new TileItemElementCollection();
        public object Tag { get; set; }
        public string Name { get; set; }
        public int Id { get; set; }
        public bool Enabled { get => enabled; set { enabled = value; Group?.Owner?.Invalidate(); } }
        public bool Visible { get; set; } = true;
        public TileItemSize ItemSize { get; set; }
        public TileItemBorderVisibility BorderVisibility { get; set; }
        public SuperToolTip SuperTip { get; set; }
        public TileGroup Group { get; internal set; }
        public string Text { get => Elements.Count > 0 ? Elements[0].Text : null; set { if (Elements.Count == 0) Elements.Add(new TileItemElement()); Elements[0].Text = value; } }
    }

    public class TileItemCollection : List<TileItem>
    {
        readonly TileGroup owner;
        internal TileItemCollection(TileGroup o) { owner = o; }
        public new void Add(TileItem i) { i.Group = owner; base.Add(i); owner.Owner?.OnItemsChanged(); }
        public void AddRange(TileItem[] items) { foreach (var i in items) Add(i); }
        public new void Clear() { base.Clear(); owner.Owner?.OnItemsChanged(); }
        public new void Remove(TileItem i) { base.Remove(i); owner.Owner?.OnItemsChanged(); }
        public TileItem Item(int index) => this[index];
    }

    public class TileGroup
    {
        public TileGroup() { Items = new TileItemCollection(this); }
        public TileItemCollection Items { get; }
        public string Name { get; set; }
        public string Text { get; set; }
        public bool Visible { get; set; } = true;
        public XtraBars.Navigation.TileBar Owner { get; internal set; }
    }

    public class TileItemEventArgs : EventArgs
    {
        public TileItemEventArgs(TileItem item) { Item = item; }
        public TileItem Item { get; }
    }
    public delegate void TileItemClickEventHandler(object sender, TileItemEventArgs e);

    public class TileItemAppearances
    {
        public AppearanceObject Normal { get; } = new AppearanceObject();
        public AppearanceObject Hovered { get; } = new AppearanceObject();
        public AppearanceObject Selected { get; } = new AppearanceObject();
        public AppearanceObject Pressed { get; } = new AppearanceObject();
    }
}

namespace DevExpress.XtraBars.Navigation
{
    using DevExpress.XtraEditors;
    public enum SelectionColorMode { Default, Item, UseItemBackColor }

    public class TileBarDropDownOptions { public Color BeakColor { get; set; } }
    public class TileBarGroup : TileGroup { }
    public class TileBarItem : TileItem { }
    public class TileGroupCollection : List<TileGroup>
    {
        readonly TileBar owner;
        internal TileGroupCollection(TileBar o) { owner = o; }
        public new void Add(TileGroup g) { g.Owner = owner; base.Add(g); owner.OnItemsChanged(); }
    }

    /// <summary>A horizontal strip of tiles; a click selects a tile and raises SelectedItemChanged and ItemClick.</summary>
    public class TileBar : BaseControl
    {
        TileItem selected, hot;
        readonly List<KeyValuePair<TileItem, Rectangle>> layout = new List<KeyValuePair<TileItem, Rectangle>>();
        public TileBar()
        {
            Groups = new TileGroupCollection(this);
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint | ControlStyles.Selectable, true);
            TabStop = true;
        }
        public TileGroupCollection Groups { get; }
        public TileItemAppearances AppearanceItem { get; } = new TileItemAppearances();
        public AppearanceObject AppearanceText { get; } = new AppearanceObject();
        public AppearanceObject AppearanceGroupText { get; } = new AppearanceObject();
        public TileBarDropDownOptions DropDownOptions { get; } = new TileBarDropDownOptions();
        public bool AllowSelectedItem { get; set; } = true;
        public bool EnableItemDoubleClickEvent { get; set; }
        public int GroupTextToItemsIndent { get; set; }
        public HorzAlignment HorizontalContentAlignment { get; set; }
        public int IndentBetweenGroups { get; set; } = 8;
        public int IndentBetweenItems { get; set; } = 4;
        public TileItemContentAlignment ItemBackgroundImageAlignment { get; set; }
        public TileItemBorderVisibility ItemBorderVisibility { get; set; }
        public TileItemContentAlignment ItemImageAlignment { get; set; }
        public Padding ItemPadding { get; set; } = new Padding(4);
        public int ItemSize { get; set; } = 60;
        public int WideTileWidth { get; set; } = 150;
        public int MaxId { get; set; }
        public TileControlScrollMode ScrollMode { get; set; }
        public Color SelectionColor { get; set; }
        public SelectionColorMode SelectionColorMode { get; set; }
        /// <summary>
        /// ShowGroupText, ScrollMode, SelectionColorMode, DropDownOptions and the alignment
        /// settings are only stored. Group captions are never drawn, and tiles past the right edge
        /// are clipped instead of scrolled. The DevExpress TileBar uses these settings for
        /// captions, scrolling and selection colors.
        /// </summary>
        public bool ShowGroupText { get; set; }
        public event TileItemClickEventHandler SelectedItemChanged;
        public event TileItemClickEventHandler ItemClick;
        public event TileItemClickEventHandler ItemDoubleClick;
        public TileItem SelectedItem
        {
            get => selected;
            set { if (selected == value) return; selected = value; Invalidate(); SelectedItemChanged?.Invoke(this, new TileItemEventArgs(value)); }
        }
        internal void OnItemsChanged()
        {
            if (selected != null && (selected.Group == null || !selected.Group.Items.Contains(selected))) selected = null;
            PerformLayout(); Invalidate();
        }
        void Layout_()
        {
            layout.Clear();
            int x = Padding.Left + 2, h = Math.Min(ItemSize, Math.Max(10, Height - Padding.Vertical - 4)), y = Padding.Top + Math.Max(0, (Height - Padding.Vertical - h) / 2);
            foreach (var g in Groups)
            {
                if (!g.Visible) continue;
                foreach (var i in g.Items)
                {
                    if (!i.Visible) continue;
                    int w = i.ItemSize == TileItemSize.Wide || i.ItemSize == TileItemSize.Large ? WideTileWidth : ItemSize;
                    layout.Add(new KeyValuePair<TileItem, Rectangle>(i, new Rectangle(x, y, w, h)));
                    x += w + IndentBetweenItems;
                }
                x += IndentBetweenGroups;
            }
        }
        TileItem ItemAt(Point p) { Layout_(); foreach (var kv in layout) if (kv.Value.Contains(p)) return kv.Key; return null; }
        protected override void OnMouseMove(MouseEventArgs e) { base.OnMouseMove(e); var i = ItemAt(e.Location); if (i != hot) { hot = i; Invalidate(); } }
        protected override void OnMouseLeave(EventArgs e) { base.OnMouseLeave(e); hot = null; Invalidate(); }
        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            var i = ItemAt(e.Location);
            if (i == null || !i.Enabled) return;
            Focus();
            if (AllowSelectedItem) SelectedItem = i;
            ItemClick?.Invoke(this, new TileItemEventArgs(i));
        }
        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            var i = ItemAt(e.Location);
            if (i != null && i.Enabled && EnableItemDoubleClickEvent) ItemDoubleClick?.Invoke(this, new TileItemEventArgs(i));
        }
        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.KeyCode != Keys.Left && e.KeyCode != Keys.Right) return;
            Layout_();
            int idx = layout.FindIndex(kv => kv.Key == selected), n = layout.Count;
            for (int k = 1; k <= n; k++)
            {
                int j = ((idx < 0 ? 0 : idx) + (e.KeyCode == Keys.Right ? k : -k) % n + n) % n;
                if (layout[j].Key.Enabled) { SelectedItem = layout[j].Key; break; }
            }
            e.Handled = true;
        }
        protected override bool IsInputKey(Keys keyData) => keyData == Keys.Left || keyData == Keys.Right || base.IsInputKey(keyData);
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            FillBack(e.Graphics, BackColor);
            Layout_();
            foreach (var kv in layout)
            {
                var i = kv.Key; var r = kv.Value;
                var a = i == selected ? AppearanceItem.Selected : i == hot ? AppearanceItem.Hovered : AppearanceItem.Normal;
                var back = a.Options.UseBackColor ? a.BackColor : i == selected ? (SelectionColor.IsEmpty ? SystemColors.Highlight : SelectionColor) : SystemColors.ControlLight;
                using (var b = new SolidBrush(back)) e.Graphics.FillRectangle(b, r);
                if (i.BorderVisibility == TileItemBorderVisibility.Always || ItemBorderVisibility == TileItemBorderVisibility.Always) e.Graphics.DrawRectangle(SystemPens.ControlDark, r.X, r.Y, r.Width - 1, r.Height - 1);
                var inner = new Rectangle(r.X + ItemPadding.Left, r.Y + ItemPadding.Top, r.Width - ItemPadding.Horizontal, r.Height - ItemPadding.Vertical);
                var fore = !i.Enabled ? SystemColors.GrayText : a.Options.UseForeColor ? a.ForeColor : AppearanceItem.Normal.Options.UseForeColor ? AppearanceItem.Normal.ForeColor : SystemColors.ControlText;
                // Each element draws its image at the left and its text centered in the rest of
                // the tile. ImageAlignment, TextAlignment and ImageToTextAlignment are not read
                // here, unlike DevExpress tiles, which place elements by these settings. Elements
                // are drawn one over another over the same inner box.
                foreach (var el in i.Elements)
                {
                    var img = el.GetImage();
                    var tr = inner;
                    if (img != null)
                    {
                        var isz = el.ImageSize.IsEmpty ? img.Size : el.ImageSize;
                        int iy = inner.Y + (inner.Height - isz.Height) / 2;
                        if (i.Enabled) e.Graphics.DrawImage(img, new Rectangle(inner.X, iy, isz.Width, isz.Height));
                        else ControlPaint.DrawImageDisabled(e.Graphics, new Bitmap(img, isz), inner.X, iy, back);
                        tr = new Rectangle(inner.X + isz.Width + el.ImageToTextIndent, inner.Y, Math.Max(0, inner.Width - isz.Width - el.ImageToTextIndent), inner.Height);
                    }
                    TextRenderer.DrawText(e.Graphics, el.Text ?? "", AppearanceText.Options.UseFont ? AppearanceText.Font : Font, tr, fore, TextFormatFlags.VerticalCenter | TextFormatFlags.HorizontalCenter | TextFormatFlags.WordBreak);
                }
                if (i == selected && Focused) ControlPaint.DrawFocusRectangle(e.Graphics, Rectangle.Inflate(r, -2, -2));
            }
        }
    }
}
