// Stand-in for DevExpress DevExpress.XtraEditors controls (labels, buttons, panels, group boxes, forms, list boxes, splitters, message box), built on System.Windows.Forms.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.Utils.Menu;
using DevExpress.XtraEditors.Controls;
using ItemCheckEventHandler = DevExpress.XtraEditors.Controls.ItemCheckEventHandler;
using ItemCheckEventArgs = DevExpress.XtraEditors.Controls.ItemCheckEventArgs;

namespace DevExpress.XtraEditors
{
    public enum LabelAutoSizeMode { Default, None, Horizontal, Vertical }
    public enum DropDownArrowStyle { Default, Show, Hide, SplitButton, ShowAlways, ShowIfAssigned, Hidden = Hide }
    public enum LineLocation { Default, Top, Bottom, Left, Right, Center }
    public enum LineOrientation { Default, Horizontal, Vertical }
    public enum SplitPanelVisibility { Both, Panel1, Panel2 }
    public enum SplitFixedPanel { None, Panel1, Panel2 }
    public enum SplitCollapsePanel { None, Panel1, Panel2 }
    public enum ImageAlignToText { None, LeftTop, LeftCenter, LeftBottom, RightTop, RightCenter, RightBottom, TopLeft, TopCenter, TopRight, BottomLeft, BottomCenter, BottomRight }
    public enum Alignment { Default, Near, Center, Far }
    public enum CheckMode { Multiple, Single }

    public class BaseButtonImageOptions : ImageCollectionImageOptions
    {
        ImageLocation loc;
        internal event EventHandler Changed;
        public ImageLocation Location { get => loc; set { loc = value; Changed?.Invoke(this, EventArgs.Empty); } }
    }
    public class SimpleButtonImageOptions : BaseButtonImageOptions { }
    public class LabelControlImageOptions : BaseButtonImageOptions { public ImageAlignToText Alignment { get; set; } }
    public class GroupCaptionImageOptions : BaseButtonImageOptions { }

    /// <summary>A painted text label with alignment, word wrap and automatic sizing.</summary>
    public class LabelControl : BaseStyleControl
    {
        LabelAutoSizeMode autoSizeMode;
        // The width the height was last fitted to: a size change that keeps it (a parent's layout or the
        // window system reporting a height) fits nothing again, so the two cannot keep resizing each other.
        int fittedWidth = -1;
        public LabelControl()
        {
            SetStyle(ControlStyles.Selectable, false);
            TabStop = false;
            BackColor = Color.Transparent;
            ImageOptions.Changed += (s, e) => Invalidate();
        }
        public LabelAutoSizeMode AutoSizeMode { get => autoSizeMode; set { autoSizeMode = value; AdjustSize(); } }
        public bool UseMnemonic { get; set; } = true;
        public bool AllowHtmlString { get; set; }
        public bool LineVisible { get; set; }
        public LineLocation LineLocation { get; set; }
        public LineOrientation LineOrientation { get; set; }
        public LabelControlImageOptions ImageOptions { get; } = new LabelControlImageOptions();
        public ImageAlignToText ImageAlignToText { get => ImageOptions.Alignment; set => ImageOptions.Alignment = value; }
        public bool ShowLineShadow { get; set; }
        protected override Size DefaultSize => new Size(63, 13);
        bool AutoSizing => autoSizeMode == LabelAutoSizeMode.Default || autoSizeMode == LabelAutoSizeMode.Horizontal || autoSizeMode == LabelAutoSizeMode.Vertical;
        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); AdjustSize(); Invalidate(); }
        protected override void OnFontChanged(EventArgs e) { base.OnFontChanged(e); AdjustSize(); }
        public override bool AutoSize { get => base.AutoSize; set { base.AutoSize = value; AdjustSize(); } }
        TextFormatFlags Flags
        {
            get
            {
                var f = Appearance.TextOptions.GetTextFormatFlags();
                if (autoSizeMode == LabelAutoSizeMode.Vertical) f = (f & ~TextFormatFlags.SingleLine) | TextFormatFlags.WordBreak;
                if (!UseMnemonic) f |= TextFormatFlags.NoPrefix;
                return f;
            }
        }
        /// <summary>
        /// With AllowHtmlString set, this stub strips every tag and draws what is left as plain
        /// text, so "&lt;b&gt;Save&lt;/b&gt; now" shows as "Save now"; DevExpress instead renders
        /// such tags as formatting.
        /// </summary>
        string ShownText => AllowHtmlString ? System.Text.RegularExpressions.Regex.Replace(Text ?? "", "<[^>]+>", "") : Text ?? "";
        public override Size GetPreferredSize(Size proposed)
        {
            var img = ImageOptions.GetImage();
            int imgW = img == null ? 0 : img.Width + 4;
            Size t;
            if (autoSizeMode == LabelAutoSizeMode.Vertical)
                t = TextRenderer.MeasureText(ShownText, TextFont, new Size(Math.Max(1, Width - Padding.Horizontal - imgW), int.MaxValue), Flags | TextFormatFlags.WordBreak);
            else t = TextRenderer.MeasureText(ShownText.Length == 0 ? " " : ShownText, TextFont, Size.Empty, Flags & ~TextFormatFlags.WordBreak);
            return new Size(t.Width + Padding.Horizontal + imgW, Math.Max(t.Height, img == null ? 0 : img.Height) + Padding.Vertical);
        }
        void AdjustSize()
        {
            if (!AutoSizing || IsLoading) return;
            var p = GetPreferredSize(Size.Empty);
            if (autoSizeMode == LabelAutoSizeMode.Vertical) { fittedWidth = Width; if (Height != p.Height && Dock != DockStyle.Fill && Dock != DockStyle.Left && Dock != DockStyle.Right) Height = p.Height; }
            else if (Dock == DockStyle.None || autoSizeMode == LabelAutoSizeMode.Default) Size = p;
        }
        protected override void OnEndInit() { AdjustSize(); base.OnEndInit(); }
        protected override void OnSizeChanged(EventArgs e) { base.OnSizeChanged(e); if (autoSizeMode == LabelAutoSizeMode.Vertical && Width != fittedWidth) AdjustSize(); }
        protected override void OnPaddingChanged(EventArgs e) { base.OnPaddingChanged(e); AdjustSize(); }
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (Appearance.Options.UseBackColor && Appearance.BackColor.A == 255) e.Graphics.Clear(Appearance.BackColor);
            var r = new Rectangle(Padding.Left, Padding.Top, Width - Padding.Horizontal, Height - Padding.Vertical);
            var img = ImageOptions.GetImage();
            // ImageAlignToText is never read in this stub: an image is always drawn at the left,
            // vertically centred, with the text 4 pixels after it, whereas DevExpress places the
            // image by that alignment.
            if (img != null)
            {
                e.Graphics.DrawImage(img, r.X, r.Y + (r.Height - img.Height) / 2, img.Width, img.Height);
                r.X += img.Width + 4; r.Width -= img.Width + 4;
            }
            TextRenderer.DrawText(e.Graphics, ShownText, TextFont, r, TextColor, Flags);
            // LineLocation, LineOrientation and ShowLineShadow are never read in this stub: the
            // line is always one horizontal stroke at mid-height, to the right of the text,
            // whereas DevExpress places the line by LineLocation.
            if (LineVisible)
            {
                var tw = TextRenderer.MeasureText(ShownText, TextFont).Width;
                int y = r.Y + r.Height / 2;
                if (tw + 4 < r.Width) e.Graphics.DrawLine(SystemPens.ControlDark, r.X + tw + 4, y, r.Right, y);
            }
        }
        protected override bool ProcessMnemonic(char charCode)
        {
            if (!UseMnemonic || !IsMnemonic(charCode, Text) || Parent == null) return false;
            Parent.SelectNextControl(this, true, true, true, false);
            return true;
        }
    }

    public class HyperlinkClickEventArgs : EventArgs
    {
        public string Link { get; set; }
        public string Text { get; set; }
        public MouseEventArgs MouseArgs { get; set; }
    }
    public delegate void HyperlinkClickEventHandler(object sender, HyperlinkClickEventArgs e);

    /// <summary>A label shown as a link; a click raises HyperlinkClick.</summary>
    public class HyperlinkLabelControl : LabelControl
    {
        bool visited, hover; LinkBehavior behavior;
        public HyperlinkLabelControl() { Cursor = Cursors.Hand; Appearance.ForeColor = SystemColors.HotTrack; Appearance.Options.UseForeColor = true; AllowHtmlString = true; }
        public event HyperlinkClickEventHandler HyperlinkClick;
        public bool LinkVisited { get => visited; set { visited = value; Appearance.ForeColor = value ? Color.Purple : SystemColors.HotTrack; } }
        public LinkBehavior LinkBehavior { get => behavior; set { behavior = value; UpdateUnderline(); } }
        public bool AutoEllipsis { get => Appearance.TextOptions.Trimming == Trimming.EllipsisCharacter; set => Appearance.TextOptions.Trimming = value ? Trimming.EllipsisCharacter : Trimming.Default; }
        void UpdateUnderline()
        {
            bool u = behavior == LinkBehavior.AlwaysUnderline || behavior == LinkBehavior.SystemDefault || (behavior == LinkBehavior.HoverUnderline && hover);
            Appearance.FontStyleDelta = u ? FontStyle.Underline : FontStyle.Regular;
        }
        protected override void OnMouseEnter(EventArgs e) { base.OnMouseEnter(e); hover = true; UpdateUnderline(); }
        protected override void OnMouseLeave(EventArgs e) { base.OnMouseLeave(e); hover = false; UpdateUnderline(); }
        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            var m = System.Text.RegularExpressions.Regex.Match(Text ?? "", "<href=?\"?([^\">]*)\"?>([^<]*)</href>");
            HyperlinkClick?.Invoke(this, new HyperlinkClickEventArgs { Link = m.Success ? m.Groups[1].Value : Text, Text = m.Success ? m.Groups[2].Value : Text, MouseArgs = e });
        }
    }

    /// <summary>A painted push button (IButtonControl: works as a form's Accept/Cancel button).</summary>
    public class BaseButton : BaseStyleControl, IButtonControl
    {
        bool pressed, hot, isDefault;
        public BaseButton()
        {
            SetStyle(ControlStyles.Selectable | ControlStyles.StandardClick, true);
            SetStyle(ControlStyles.StandardDoubleClick, false);
            TabStop = true;
            ImageOptions.Changed += (s, e) => Invalidate();
        }
        public DialogResult DialogResult { get; set; }
        public SimpleButtonImageOptions ImageOptions { get; } = new SimpleButtonImageOptions();
        public Image Image { get => ImageOptions.Image; set { ImageOptions.Image = value; Invalidate(); } }
        public ImageLocation ImageLocation { get => ImageOptions.Location; set => ImageOptions.Location = value; }
        public BorderStyles ButtonStyle { get => BorderStyle; set => BorderStyle = value; }
        public bool ShowFocusRectangle { get; set; } = true;
        public bool AllowFocus { get => GetStyle(ControlStyles.Selectable); set { SetStyle(ControlStyles.Selectable, value); TabStop = value; } }
        public bool AutoWidthInLayoutControl { get; set; }
        public AppearanceObject AppearancePressed { get; } = new AppearanceObject();
        /// <summary>
        /// Only AppearancePressed.BackColor is read when this stub paints; AppearanceHovered,
        /// AppearanceDisabled and AllowGlyphSkinning are stored and ignored, while DevExpress
        /// applies each appearance in its state.
        /// </summary>
        public AppearanceObject AppearanceHovered { get; } = new AppearanceObject();
        public AppearanceObject AppearanceDisabled { get; } = new AppearanceObject();
        public bool AllowGlyphSkinning { get; set; }
        protected override Size DefaultSize => new Size(75, 23);
        protected virtual bool IsPushed => pressed;
        public void NotifyDefault(bool value) { isDefault = value; Invalidate(); }
        public void PerformClick() { if (CanSelect || Enabled) OnClick(EventArgs.Empty); }
        protected override void OnClick(EventArgs e)
        {
            var f = FindForm();
            if (f != null && DialogResult != DialogResult.None) f.DialogResult = DialogResult;
            base.OnClick(e);
        }
        protected override void OnMouseDown(MouseEventArgs e) { base.OnMouseDown(e); if (e.Button == MouseButtons.Left) { pressed = true; if (AllowFocus) Focus(); Invalidate(); } }
        protected override void OnMouseUp(MouseEventArgs e) { base.OnMouseUp(e); pressed = false; Invalidate(); }
        protected override void OnMouseEnter(EventArgs e) { base.OnMouseEnter(e); hot = true; Invalidate(); }
        protected override void OnMouseLeave(EventArgs e) { base.OnMouseLeave(e); hot = false; Invalidate(); }
        protected override void OnGotFocus(EventArgs e) { base.OnGotFocus(e); Invalidate(); }
        protected override void OnLostFocus(EventArgs e) { base.OnLostFocus(e); Invalidate(); }
        protected override void OnKeyUp(KeyEventArgs e) { base.OnKeyUp(e); if (e.KeyCode == Keys.Space) PerformClick(); }
        protected override bool IsInputKey(Keys keyData) => keyData == Keys.Space || base.IsInputKey(keyData);
        protected override bool ProcessMnemonic(char charCode)
        {
            if (Enabled && Visible && IsMnemonic(charCode, Text)) { PerformClick(); return true; }
            return base.ProcessMnemonic(charCode);
        }
        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); Invalidate(); if (AutoSize) Size = GetPreferredSize(Size.Empty); }
        public override Size GetPreferredSize(Size proposed)
        {
            var t = TextRenderer.MeasureText(Text ?? "", TextFont);
            var img = ImageOptions.GetImage();
            int w = t.Width + 16 + (img == null ? 0 : img.Width + 4) + ExtraWidth, h = Math.Max(t.Height, img == null ? 0 : img.Height) + 10;
            return new Size(Math.Max(w, MinimumSize.Width), Math.Max(h, MinimumSize.Height));
        }
        protected virtual int ExtraWidth => 0;
        protected virtual Rectangle ButtonBodyRect => ClientRectangle;
        protected override void OnPaint(PaintEventArgs e)
        {
            var body = ButtonBodyRect;
            var state = !Enabled ? System.Windows.Forms.VisualStyles.PushButtonState.Disabled : IsPushed ? System.Windows.Forms.VisualStyles.PushButtonState.Pressed
                : hot ? System.Windows.Forms.VisualStyles.PushButtonState.Hot : isDefault ? System.Windows.Forms.VisualStyles.PushButtonState.Default : System.Windows.Forms.VisualStyles.PushButtonState.Normal;
            InvokePaintBackground(this, e);
            if (BorderStyle != BorderStyles.NoBorder || IsPushed || hot) ButtonRenderer.DrawButton(e.Graphics, body, false, state);
            var back = IsPushed && AppearancePressed.Options.UseBackColor ? AppearancePressed.BackColor : Appearance.Options.UseBackColor ? Appearance.BackColor : Color.Empty;
            if (!back.IsEmpty) using (var b = new SolidBrush(back)) e.Graphics.FillRectangle(b, Rectangle.Inflate(body, -2, -2));
            var img = ImageOptions.GetImage();
            var inner = Rectangle.Inflate(body, -4, -2);
            var text = Text ?? "";
            var ts = TextRenderer.MeasureText(text, TextFont);
            if (img != null)
            {
                int gap = text.Length == 0 ? 0 : ImageOptions.ImageToTextIndent >= 0 ? ImageOptions.ImageToTextIndent : 4;
                Rectangle ir;
                if (ImageOptions.Location == ImageLocation.MiddleLeft || (ImageOptions.Location == ImageLocation.Default && text.Length > 0))
                {
                    int total = img.Width + gap + ts.Width;
                    int x = ImageOptions.Location == ImageLocation.MiddleLeft ? inner.X : inner.X + Math.Max(0, (inner.Width - total) / 2);
                    ir = new Rectangle(x, inner.Y + (inner.Height - img.Height) / 2, img.Width, img.Height);
                    inner = new Rectangle(ir.Right + gap, inner.Y, Math.Max(0, inner.Right - ir.Right - gap), inner.Height);
                    if (ImageOptions.Location != ImageLocation.MiddleLeft) inner.Width = ts.Width;
                }
                else if (ImageOptions.Location == ImageLocation.MiddleRight)
                {
                    ir = new Rectangle(inner.Right - img.Width, inner.Y + (inner.Height - img.Height) / 2, img.Width, img.Height);
                    inner.Width -= img.Width + gap;
                }
                else ir = new Rectangle(inner.X + (inner.Width - img.Width) / 2, inner.Y + (inner.Height - img.Height) / 2, img.Width, img.Height);
                if (Enabled) e.Graphics.DrawImage(img, ir); else ControlPaint.DrawImageDisabled(e.Graphics, img, ir.X, ir.Y, SystemColors.Control);
            }
            if (text.Length > 0)
            {
                var flags = TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis | TextFormatFlags.SingleLine;
                var h = Appearance.TextOptions.HAlignment;
                flags |= h == HorzAlignment.Near ? TextFormatFlags.Left : h == HorzAlignment.Far ? TextFormatFlags.Right : TextFormatFlags.HorizontalCenter;
                TextRenderer.DrawText(e.Graphics, text, TextFont, inner, TextColor, flags);
            }
            if (Focused && ShowFocusRectangle && ShowFocusCues) ControlPaint.DrawFocusRectangle(e.Graphics, Rectangle.Inflate(body, -3, -3));
        }
    }

    public class SimpleButton : BaseButton
    {
        public SimpleButton() { }
    }

    /// <summary>A button that stays pushed; buttons with one GroupIndex in a parent work as a radio set.</summary>
    public class CheckButton : SimpleButton
    {
        bool check;
        public CheckButton() { }
        public CheckButton(bool check) { this.check = check; }
        public event EventHandler CheckedChanged;
        public int GroupIndex { get; set; } = -1;
        public bool AllowAllUnchecked { get; set; }
        public bool Checked
        {
            get => check;
            set
            {
                if (check == value) return;
                check = value;
                if (check && GroupIndex >= 0 && Parent != null)
                    foreach (Control c in Parent.Controls) if (c != this && c is CheckButton o && o.GroupIndex == GroupIndex) o.Checked = false;
                Invalidate();
                CheckedChanged?.Invoke(this, EventArgs.Empty);
            }
        }
        protected override bool IsPushed => check || base.IsPushed;
        protected override void OnClick(EventArgs e)
        {
            if (!check) Checked = true;
            else if (GroupIndex < 0 || AllowAllUnchecked) Checked = false;
            base.OnClick(e);
        }
    }

    public class ShowDropDownControlEventArgs : EventArgs
    {
        public ShowDropDownControlEventArgs(IDXDropDownControl control) { DropDownControl = control; }
        public IDXDropDownControl DropDownControl { get; set; }
    }
    public delegate void ShowDropDownControlEventHandler(object sender, ShowDropDownControlEventArgs e);

    /// <summary>A button with a drop-down arrow that opens its DropDownControl (a popup menu) below it.</summary>
    public class DropDownButton : SimpleButton
    {
        DropDownArrowStyle arrowStyle;
        public DropDownButton() { }
        public IDXDropDownControl DropDownControl { get; set; }
        public DropDownArrowStyle DropDownArrowStyle { get => arrowStyle; set { arrowStyle = value; Invalidate(); } }
        public bool ActAsDropDown { get; set; }
        public IDXMenuManager MenuManager { get; set; }
        public event ShowDropDownControlEventHandler ShowDropDownControl;
        public event EventHandler ArrowButtonClick;
        public bool IsOpened => DropDownControl != null && DropDownControl.Visible;
        bool SplitArrow => arrowStyle == DropDownArrowStyle.Default || arrowStyle == DropDownArrowStyle.SplitButton;
        bool ArrowShown => arrowStyle != DropDownArrowStyle.Hide && (arrowStyle != DropDownArrowStyle.ShowIfAssigned || DropDownControl != null);
        const int ArrowWidth = 16;
        protected override int ExtraWidth => ArrowShown ? ArrowWidth : 0;
        protected override Rectangle ButtonBodyRect => ArrowShown && SplitArrow ? new Rectangle(0, 0, Width - ArrowWidth, Height) : ClientRectangle;
        /// <summary>Opens the drop-down control under the button.</summary>
        public void ShowDropDown()
        {
            var args = new ShowDropDownControlEventArgs(DropDownControl);
            ShowDropDownControl?.Invoke(this, args);
            DropDownControl = args.DropDownControl;
            DropDownControl?.Show(MenuManager, this, new Point(0, Height));
        }
        public void HideDropDown() => DropDownControl?.Hide();
        protected override void OnClick(EventArgs e)
        {
            var p = PointToClient(Cursor.Position);
            bool onArrow = ArrowShown && SplitArrow && p.X >= Width - ArrowWidth;
            if (onArrow) { ArrowButtonClick?.Invoke(this, EventArgs.Empty); ShowDropDown(); return; }
            if (ActAsDropDown || (ArrowShown && !SplitArrow)) { ShowDropDown(); return; }
            base.OnClick(e);
        }
        protected override void OnKeyDown(KeyEventArgs e) { base.OnKeyDown(e); if (e.KeyCode == Keys.Down && e.Alt || e.KeyCode == Keys.F4) { ShowDropDown(); e.Handled = true; } }
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (!ArrowShown) return;
            var r = new Rectangle(Width - ArrowWidth, 0, ArrowWidth, Height);
            if (SplitArrow) ButtonRenderer.DrawButton(e.Graphics, r, false, Enabled ? System.Windows.Forms.VisualStyles.PushButtonState.Normal : System.Windows.Forms.VisualStyles.PushButtonState.Disabled);
            int cx = r.X + r.Width / 2, cy = r.Y + r.Height / 2;
            e.Graphics.FillPolygon(Enabled ? SystemBrushes.ControlText : SystemBrushes.GrayText, new[] { new Point(cx - 4, cy - 2), new Point(cx + 4, cy - 2), new Point(cx, cy + 2) });
        }
    }

    /// <summary>A container with a border; the border is kept out of the area that docked children fill.</summary>
    public class PanelControl : BaseStyleControl
    {
        AutoSizeMode autoSizeMode = AutoSizeMode.GrowOnly;
        /// <summary>Where the caption and its image were last painted.</summary>
        protected internal Utils.Drawing.GroupObjectInfoArgs viewInfo = new Utils.Drawing.GroupObjectInfoArgs();
        public PanelControl() { SetStyle(ControlStyles.ContainerControl | ControlStyles.SupportsTransparentBackColor, true); SetStyle(ControlStyles.Selectable, false); TabStop = false; }
        protected override Size DefaultSize => new Size(200, 100);
        public Image ContentImage { get; set; }
        public ContentAlignment ContentImageAlignment { get; set; } = ContentAlignment.MiddleCenter;
        public AutoSizeMode AutoSizeMode { get => autoSizeMode; set { autoSizeMode = value; Parent?.PerformLayout(); } }
        protected int BorderWidth => BorderStyle == BorderStyles.NoBorder ? 0 : 2;
        public override Rectangle DisplayRectangle
        {
            get
            {
                var r = ClientRectangle;
                int b = BorderWidth;
                var top = HeaderHeight;
                return new Rectangle(r.X + b + Padding.Left, r.Y + b + top + Padding.Top, Math.Max(0, r.Width - 2 * b - Padding.Horizontal), Math.Max(0, r.Height - 2 * b - top - Padding.Vertical));
            }
        }
        internal virtual int HeaderHeight => 0;
        public override Size GetPreferredSize(Size proposed)
        {
            int w = 0, h = 0;
            foreach (Control c in Controls)
            {
                if (!c.Visible) continue;
                var s = c.Dock == DockStyle.Fill || c.AutoSize ? c.GetPreferredSize(Size.Empty) : c.Size;
                if (c.Dock == DockStyle.None) { w = Math.Max(w, c.Right + c.Margin.Right - DisplayRectangle.X); h = Math.Max(h, c.Bottom + c.Margin.Bottom - DisplayRectangle.Y); }
                else if (c.Dock == DockStyle.Top || c.Dock == DockStyle.Bottom) { h += s.Height + c.Margin.Vertical; w = Math.Max(w, s.Width + c.Margin.Horizontal); }
                else if (c.Dock == DockStyle.Left || c.Dock == DockStyle.Right) { w += s.Width + c.Margin.Horizontal; h = Math.Max(h, s.Height + c.Margin.Vertical); }
                else { w = Math.Max(w, s.Width + c.Margin.Horizontal); h = Math.Max(h, s.Height + c.Margin.Vertical); }
            }
            var size = new Size(w + 2 * BorderWidth + Padding.Horizontal, h + 2 * BorderWidth + HeaderHeight + Padding.Vertical);
            if (autoSizeMode == AutoSizeMode.GrowOnly) size = new Size(Math.Max(size.Width, Width), Math.Max(size.Height, Height));
            return size;
        }
        protected override void OnPaint(PaintEventArgs e)
        {
            if (Appearance.Options.UseBackColor && Appearance.BackColor.A == 255) e.Graphics.Clear(Appearance.BackColor);
            // ContentImageAlignment is never read in this stub: the content image is placed by
            // PictureEdit.Fit in clip mode over the client area, whereas DevExpress positions it
            // by that alignment.
            if (ContentImage != null) e.Graphics.DrawImage(ContentImage, PictureEdit.Fit(ContentImage.Size, ClientRectangle, PictureSizeMode.Clip));
            base.OnPaint(e);
            if (BorderStyle != BorderStyles.NoBorder) ControlPaint.DrawBorder3D(e.Graphics, new Rectangle(0, HeaderHeight > 0 ? 0 : 0, Width, Height), BorderStyle == BorderStyles.Simple || BorderStyle == BorderStyles.Flat ? Border3DStyle.Flat : Border3DStyle.Etched);
        }
        protected override void OnControlAdded(ControlEventArgs e) { base.OnControlAdded(e); if (AutoSize) Parent?.PerformLayout(); }
    }

    /// <summary>A panel with a caption bar; optional header buttons (check or push) raise CustomButton* events.</summary>
    public class GroupControl : PanelControl
    {
        bool showCaption = true;
        readonly List<KeyValuePair<ButtonPanel.IBaseButton, Rectangle>> headerRects = new List<KeyValuePair<ButtonPanel.IBaseButton, Rectangle>>();
        public GroupControl()
        {
            AppearanceCaption.Changed += (s, e) => { PerformLayout(); Invalidate(); };
            CustomHeaderButtons.CollectionChanged += (s, e) => Invalidate();
        }
        public AppearanceObject AppearanceCaption { get; } = new AppearanceObject();
        public bool ShowCaption { get => showCaption; set { showCaption = value; PerformLayout(); Invalidate(); } }
        /// <summary>
        /// CaptionLocation and GroupStyle are only stored: this stub always paints the caption bar
        /// across the top, while DevExpress can put the caption on any side by CaptionLocation.
        /// </summary>
        public Locations CaptionLocation { get; set; }
        public GroupStyle GroupStyle { get; set; }
        public GroupCaptionImageOptions CaptionImageOptions { get; } = new GroupCaptionImageOptions();
        public ButtonsPanelControl.BaseButtonCollection CustomHeaderButtons { get; } = new ButtonsPanelControl.BaseButtonCollection();
        public GroupElementLocation CustomHeaderButtonsLocation { get; set; }
        public event XtraBars.Docking2010.BaseButtonEventHandler CustomButtonClick;
        public event XtraBars.Docking2010.BaseButtonEventHandler CustomButtonChecked;
        public event XtraBars.Docking2010.BaseButtonEventHandler CustomButtonUnchecked;
        public event GroupCaptionCustomDrawEventHandler CustomDrawCaption;
        Font CaptionFont => AppearanceCaption.Options.UseFont ? AppearanceCaption.Font : Font;
        internal override int HeaderHeight => showCaption ? CaptionFont.Height + 8 : 0;
        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); Invalidate(); }
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (!showCaption) return;
            var cap = new Rectangle(0, 0, Width, HeaderHeight);
            var back = AppearanceCaption.Options.UseBackColor ? AppearanceCaption.BackColor : SystemColors.Control;
            using (var b = new SolidBrush(back)) e.Graphics.FillRectangle(b, cap);
            e.Graphics.DrawLine(SystemPens.ControlDark, 0, cap.Bottom - 1, Width, cap.Bottom - 1);
            if (CustomDrawCaption != null)
            {
                var a = new GroupCaptionCustomDrawEventArgs(new Utils.Drawing.GraphicsCache(e.Graphics), cap, AppearanceCaption);
                CustomDrawCaption(this, a);
                if (a.Handled) return;
            }
            int x = 6;
            var img = CaptionImageOptions.GetImage();
            viewInfo.Bounds = ClientRectangle; viewInfo.Caption = Text; viewInfo.CaptionBounds = cap; viewInfo.CaptionImageBounds = Rectangle.Empty;
            if (img != null) { viewInfo.CaptionImageBounds = new Rectangle(x, (cap.Height - img.Height) / 2, img.Width, img.Height); e.Graphics.DrawImage(img, viewInfo.CaptionImageBounds); x += img.Width + 4; }
            var textSize = TextRenderer.MeasureText(Text ?? "", CaptionFont);
            int btnX = CustomHeaderButtonsLocation == GroupElementLocation.AfterText ? x + textSize.Width + 6 : Width - 6;
            headerRects.Clear();
            // Header buttons: check buttons as check boxes with their caption, push buttons as small buttons.
            var buttons = new List<ButtonPanel.IBaseButton>();
            foreach (ButtonPanel.IBaseButton b in CustomHeaderButtons) if (b.Properties.Visible) buttons.Add(b);
            if (CustomHeaderButtonsLocation != GroupElementLocation.AfterText) buttons.Reverse();
            // This stub paints header buttons from their caption and style only; their
            // ImageOptions and ToolTip are not shown, unlike DevExpress, which draws button images
            // and shows their tooltips.
            foreach (var b in buttons)
            {
                var p = b.Properties;
                int w = (p.UseCaption ? TextRenderer.MeasureText(p.Caption ?? "", CaptionFont).Width : 0) + (p.Style == XtraBars.Docking2010.ButtonStyle.CheckButton ? 18 : 12);
                var r = CustomHeaderButtonsLocation == GroupElementLocation.AfterText ? new Rectangle(btnX, 2, w, cap.Height - 4) : new Rectangle(btnX - w, 2, w, cap.Height - 4);
                if (CustomHeaderButtonsLocation == GroupElementLocation.AfterText) btnX += w + 4; else btnX -= w + 4;
                headerRects.Add(new KeyValuePair<ButtonPanel.IBaseButton, Rectangle>(b, r));
                bool en = Enabled && p.Enabled;
                if (p.Style == XtraBars.Docking2010.ButtonStyle.CheckButton)
                {
                    ControlPaint.DrawCheckBox(e.Graphics, new Rectangle(r.X, r.Y + (r.Height - 13) / 2, 13, 13), (p.Checked ? ButtonState.Checked : ButtonState.Normal) | (en ? 0 : ButtonState.Inactive) | ButtonState.Flat);
                    if (p.UseCaption) TextRenderer.DrawText(e.Graphics, p.Caption, CaptionFont, new Rectangle(r.X + 16, r.Y, r.Width - 16, r.Height), en ? SystemColors.ControlText : SystemColors.GrayText, TextFormatFlags.VerticalCenter | TextFormatFlags.Left);
                }
                else
                {
                    ButtonRenderer.DrawButton(e.Graphics, r, p.UseCaption ? p.Caption : "", CaptionFont, false, en ? System.Windows.Forms.VisualStyles.PushButtonState.Normal : System.Windows.Forms.VisualStyles.PushButtonState.Disabled);
                }
            }
            var textColor = !Enabled ? SystemColors.GrayText : AppearanceCaption.Options.UseForeColor ? AppearanceCaption.ForeColor : SystemColors.ControlText;
            TextRenderer.DrawText(e.Graphics, Text ?? "", CaptionFont, new Rectangle(x, 0, Math.Max(0, Width - x - 4), cap.Height), textColor, TextFormatFlags.VerticalCenter | TextFormatFlags.Left | TextFormatFlags.EndEllipsis | TextFormatFlags.SingleLine);
        }
        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            foreach (var kv in headerRects)
            {
                if (!kv.Value.Contains(e.Location)) continue;
                var b = kv.Key; var p = b.Properties;
                if (!p.Enabled) return;
                var args = new XtraBars.Docking2010.BaseButtonEventArgs(b);
                if (p.Style == XtraBars.Docking2010.ButtonStyle.CheckButton)
                {
                    p.Checked = !p.Checked;
                    (p.Checked ? CustomButtonChecked : CustomButtonUnchecked)?.Invoke(this, args);
                }
                CustomButtonClick?.Invoke(this, args);
                Invalidate();
                return;
            }
        }
    }

    public class GroupCaptionCustomDrawEventArgs : EventArgs
    {
        public GroupCaptionCustomDrawEventArgs(Utils.Drawing.GraphicsCache cache, Rectangle bounds, AppearanceObject appearance) { Cache = cache; Bounds = bounds; Appearance = appearance; }
        /// <summary>Paints the element as it would be without a handler.</summary>
        public void DefaultDraw()
        {
            if (Appearance != null && Appearance.Options.UseBackColor) Appearance.FillRectangle(Cache, Bounds);
            Handled = true;
        }
        public Utils.Drawing.GraphicsCache Cache { get; }
        public Graphics Graphics => Cache.Graphics;
        public Rectangle Bounds { get; }
        public AppearanceObject Appearance { get; }
        public bool Handled { get; set; }
    }
    public delegate void GroupCaptionCustomDrawEventHandler(object sender, GroupCaptionCustomDrawEventArgs e);

    /// <summary>A form that carries look-and-feel settings.</summary>
    public class XtraForm : Form
    {
        public XtraForm() { LookAndFeel = new UserLookAndFeel(this); }
        [Browsable(false)] public UserLookAndFeel LookAndFeel { get; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public FormShowMode ShowMode { get; set; }
        public FormIconOptions IconOptions { get; } = new FormIconOptions();
        public DefaultBoolean FormBorderEffect { get; set; }
        /// <summary>
        /// AllowFormSkin, FormBorderEffect, ShowMode, SuppressDeactivation and IconOptions are only
        /// stored in this stub: the form keeps the standard Windows frame and icon, whereas
        /// DevExpress paints a skinned title bar and takes the icon from IconOptions.
        /// </summary>
        public bool AllowFormSkin { get; set; } = true;
        public static bool SuppressDeactivation { get; set; }
        bool closeBox = true;
        /// <summary>Whether the title bar shows the close button (CS_NOCLOSE when not).</summary>
        public bool CloseBox { get => closeBox; set { closeBox = value; if (IsHandleCreated) RecreateHandle(); } }
        protected override CreateParams CreateParams { get { var p = base.CreateParams; if (!closeBox) p.ClassStyle |= 0x200; return p; } }
    }
    public enum FormShowMode { Default, AfterInitialization }
    public class FormIconOptions { public Image Image { get; set; } public Utils.Svg.SvgImage SvgImage { get; set; } public bool ShowIcon { get; set; } = true; }

    public class XtraUserControl : UserControl
    {
        bool loaded;
        public XtraUserControl() { LookAndFeel = new UserLookAndFeel(this); Appearance.Changed += (s, e) => Appearance.ApplyTo(this); }
        /// <summary>Runs once, at the first Load of the control.</summary>
        protected virtual void OnFirstLoad() { }
        protected override void OnLoad(EventArgs e) { base.OnLoad(e); if (!loaded) { loaded = true; OnFirstLoad(); } }
        [Browsable(false)] public UserLookAndFeel LookAndFeel { get; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
    }

    public class XtraScrollableControl : ScrollableControl
    {
        public XtraScrollableControl() { LookAndFeel = new UserLookAndFeel(this); AutoScroll = true; }
        [Browsable(false)] public UserLookAndFeel LookAndFeel { get; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
    }

    /// <summary>A thin line that separates groups of controls.</summary>
    public class SeparatorControl : BaseStyleControl
    {
        public SeparatorControl() { SetStyle(ControlStyles.Selectable, false); TabStop = false; Padding = new Padding(9); }
        public Color LineColor { get; set; }
        public int LineThickness { get; set; } = 1;
        public Alignment LineAlignment { get; set; } = Alignment.Center;
        public Orientation LineOrientation { get; set; }
        public bool AutoSizeMode { get; set; }
        protected override Size DefaultSize => new Size(200, 19);
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var r = new Rectangle(Padding.Left, Padding.Top, Width - Padding.Horizontal, Height - Padding.Vertical);
            using (var p = new Pen(LineColor.IsEmpty ? SystemColors.ControlDark : LineColor, Math.Max(1, LineThickness)))
            {
                if (LineOrientation == Orientation.Vertical)
                {
                    int x = LineAlignment == Alignment.Near ? r.Left : LineAlignment == Alignment.Far ? r.Right : r.Left + r.Width / 2;
                    e.Graphics.DrawLine(p, x, r.Top, x, r.Bottom);
                }
                else
                {
                    int y = LineAlignment == Alignment.Near ? r.Top : LineAlignment == Alignment.Far ? r.Bottom : r.Top + r.Height / 2;
                    e.Graphics.DrawLine(p, r.Left, y, r.Right, y);
                }
            }
        }
    }

    public class SplitGroupPanel : PanelControl
    {
        public SplitGroupPanel() { BorderStyle = BorderStyles.NoBorder; }
        public int MinSize { get; set; } = 10;
        public bool ShowCaption { get; set; }
    }

    /// <summary>Two panels with a splitter the user drags; Horizontal puts them side by side.</summary>
    public class SplitContainerControl : BaseStyleControl
    {
        int pos = 100; bool horizontal = true; bool dragging;
        SplitPanelVisibility visibility;
        const int SplitterWidth = 6;
        public SplitContainerControl()
        {
            Panel1 = new SplitGroupPanel(); Panel2 = new SplitGroupPanel();
            Controls.Add(Panel1); Controls.Add(Panel2);
            SetStyle(ControlStyles.Selectable, false);
        }
        public SplitGroupPanel Panel1 { get; }
        public SplitGroupPanel Panel2 { get; }
        public bool Horizontal { get => horizontal; set { horizontal = value; PerformLayout(); Invalidate(); } }
        public int SplitterPosition { get => pos; set { pos = Math.Max(0, value); PerformLayout(); SplitterPositionChanged?.Invoke(this, EventArgs.Empty); } }
        public SplitPanelVisibility PanelVisibility { get => visibility; set { visibility = value; PerformLayout(); } }
        public SplitFixedPanel FixedPanel { get; set; } = SplitFixedPanel.Panel1;
        public SplitCollapsePanel CollapsePanel { get; set; }
        public bool IsSplitterFixed { get; set; }
        /// <summary>
        /// Collapsed is a plain property in this stub: setting it lays nothing out until the next
        /// layout pass, whereas DevExpress collapses the panel at once.
        /// </summary>
        public bool Collapsed { get; set; }
        public event EventHandler SplitterPositionChanged;
        public event EventHandler SplitterMoved;
        protected override Size DefaultSize => new Size(400, 200);
        int Extent => horizontal ? Width : Height;
        int Pos1 => FixedPanel == SplitFixedPanel.Panel2 ? Extent - pos - SplitterWidth : pos;
        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            if (Panel1 == null) return;
            var r = ClientRectangle;
            if (visibility != SplitPanelVisibility.Both || Collapsed)
            {
                bool one = visibility == SplitPanelVisibility.Panel1 || (Collapsed && CollapsePanel == SplitCollapsePanel.Panel2);
                Panel1.Visible = one; Panel2.Visible = !one;
                (one ? Panel1 : Panel2).Bounds = r;
                return;
            }
            Panel1.Visible = Panel2.Visible = true;
            int p = Math.Max(Panel1.MinSize, Math.Min(Pos1, Extent - SplitterWidth - Panel2.MinSize));
            if (horizontal) { Panel1.SetBounds(0, 0, p, r.Height); Panel2.SetBounds(p + SplitterWidth, 0, Math.Max(0, r.Width - p - SplitterWidth), r.Height); }
            else { Panel1.SetBounds(0, 0, r.Width, p); Panel2.SetBounds(0, p + SplitterWidth, r.Width, Math.Max(0, r.Height - p - SplitterWidth)); }
        }
        bool OnSplitter(Point pt) { int v = horizontal ? pt.X : pt.Y; return v >= Pos1 && v < Pos1 + SplitterWidth; }
        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (IsSplitterFixed) return;
            Cursor = OnSplitter(e.Location) || dragging ? (horizontal ? Cursors.VSplit : Cursors.HSplit) : Cursors.Default;
            if (!dragging) return;
            int v = horizontal ? e.X : e.Y;
            SplitterPosition = FixedPanel == SplitFixedPanel.Panel2 ? Extent - v - SplitterWidth / 2 : v - SplitterWidth / 2;
        }
        protected override void OnMouseDown(MouseEventArgs e) { base.OnMouseDown(e); if (!IsSplitterFixed && OnSplitter(e.Location)) { dragging = true; Capture = true; } }
        protected override void OnMouseUp(MouseEventArgs e) { base.OnMouseUp(e); if (dragging) { dragging = false; Capture = false; SplitterMoved?.Invoke(this, EventArgs.Empty); } }
    }

    /// <summary>A list box over the WinForms ListBox.</summary>
    public class BaseListBoxControl : BaseStyleControl
    {
        protected readonly ListBox list;
        public BaseListBoxControl()
        {
            list = CreateList();
            list.Dock = DockStyle.Fill; list.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle; list.IntegralHeight = false;
            list.SelectedIndexChanged += (s, e) => { SelectedIndexChanged?.Invoke(this, e); SelectedValueChanged?.Invoke(this, e); };
            list.MouseDown += (s, e) => OnMouseDown(e);
            list.MouseUp += (s, e) => OnMouseUp(e);
            list.MouseMove += (s, e) => OnMouseMove(e);
            list.MouseClick += (s, e) => OnMouseClick(e);
            list.Click += (s, e) => OnClick(e);
            list.DoubleClick += (s, e) => OnDoubleClick(e);
            list.KeyDown += (s, e) => OnKeyDown(e);
            list.DrawItem += (s, e) =>
            {
                if (e.Index < 0) return;
                var a = new AppearanceObject(Appearance);
                if (!Appearance.Options.UseFont) a.Font = Font;
                var args = new ListBoxDrawItemEventArgs(e.Graphics, a, e.Bounds, list.Items[e.Index], e.Index, e.State, DrawItemDefault);
                drawItem?.Invoke(this, args);
                if (!args.Handled) DrawItemDefault(args);
                DrawContextButtons(e.Graphics, e.Index, e.Bounds);
            };
            list.MouseClick += (s, e) =>
            {
                foreach (var kv in contextRects)
                    if (kv.Value.Value.Contains(e.Location)) { ContextButtonClick?.Invoke(this, new ContextItemClickEventArgs(kv.Value.Key, list.Items[kv.Key], kv.Key)); return; }
            };
            ContextButtons = new ContextItemCollection();
            Controls.Add(list);
            SetStyle(ControlStyles.Selectable, false);
        }
        protected virtual ListBox CreateList() => new ListBox();
        internal virtual void DrawItemDefault(ListBoxDrawItemEventArgs e) => e.DrawDefaultItem();
        public DefaultBoolean ShowToolTipForTrimmedText { get; set; }
        public bool HorizontalScrollbar { get => list.HorizontalScrollbar; set => list.HorizontalScrollbar = value; }
        readonly Dictionary<int, KeyValuePair<ContextItem, Rectangle>> contextRects = new Dictionary<int, KeyValuePair<ContextItem, Rectangle>>();
        public ContextItemCollection ContextButtons { get; }
        public event ContextItemClickEventHandler ContextButtonClick;
        public event ListBoxControlContextButtonCustomizeEventHandler CustomizeContextItem;
        /// <summary>Draws the visible context buttons of an item at its right edge.</summary>
        void DrawContextButtons(Graphics g, int index, Rectangle bounds)
        {
            contextRects.Remove(index);
            int right = bounds.Right - 2;
            foreach (var b in ContextButtons)
            {
                var item = b.Clone();
                CustomizeContextItem?.Invoke(this, new ListBoxControlContextButtonCustomizeEventArgs(index, list.Items[index], item));
                if (item.Visibility == ContextItemVisibility.Hidden) continue;
                int sz = Math.Max(8, bounds.Height - 4);
                var r = new Rectangle(right - sz, bounds.Y + (bounds.Height - sz) / 2, sz, sz);
                right -= sz + 2;
                var img = item.ImageOptionsCollection.ItemNormal.SvgImage != null ? item.ImageOptionsCollection.ItemNormal.SvgImage.Render(r.Size) : item.ImageOptionsCollection.ItemNormal.Image;
                if (img != null) g.DrawImage(img, r); else ControlPaint.DrawComboButton(g, r, ButtonState.Flat);
                contextRects[index] = new KeyValuePair<ContextItem, Rectangle>(item, r);
            }
        }
        protected override void OnLayout(LayoutEventArgs e) { if (ContextButtons != null && ContextButtons.Count > 0 && list.DrawMode == DrawMode.Normal) list.DrawMode = DrawMode.OwnerDrawFixed; base.OnLayout(e); }
        public override void Refresh() { list.Invalidate(); base.Refresh(); }
        public event EventHandler SelectedIndexChanged;
        public event EventHandler SelectedValueChanged;
        event ListBoxDrawItemEventHandler drawItem;
        public event ListBoxDrawItemEventHandler DrawItem { add { drawItem += value; list.DrawMode = DrawMode.OwnerDrawFixed; } remove => drawItem -= value; }
        ListBoxDrawItemEventHandler DrawItemHandler => drawItem;
        public ListBox.ObjectCollection Items => list.Items;
        public int SelectedIndex { get => list.SelectedIndex; set => list.SelectedIndex = value; }
        public object SelectedItem { get => list.SelectedItem; set => list.SelectedItem = value; }
        public object SelectedValue { get => list.SelectedValue; set => list.SelectedValue = value; }
        public ListBox.SelectedObjectCollection SelectedItems => list.SelectedItems;
        public ListBox.SelectedIndexCollection SelectedIndices => list.SelectedIndices;
        public SelectionMode SelectionMode { get => list.SelectionMode; set => list.SelectionMode = value; }
        public object DataSource { get => list.DataSource; set => list.DataSource = value; }
        public string DisplayMember { get => list.DisplayMember; set => list.DisplayMember = value; }
        public string ValueMember { get => list.ValueMember; set => list.ValueMember = value; }
        public int ItemHeight { get => list.ItemHeight; set => list.ItemHeight = value; }
        public bool MultiColumn { get => list.MultiColumn; set => list.MultiColumn = value; }
        /// <summary>
        /// HotTrackItems and ShowToolTipForTrimmedText are stored but never read by this stub, so
        /// no item is highlighted under the mouse and no tooltip shows for trimmed text; DevExpress
        /// acts on both.
        /// </summary>
        public bool HotTrackItems { get; set; }
        public int ItemCount => list.Items.Count;
        public int TopIndex { get => list.TopIndex; set => list.TopIndex = value; }
        /// <summary>
        /// SortOrder.Descending sorts ascending in this stub, because it maps onto ListBox.Sorted,
        /// and it reads back as Ascending; DevExpress sorts descending for it.
        /// </summary>
        public SortOrder SortOrder { get => list.Sorted ? SortOrder.Ascending : SortOrder.None; set => list.Sorted = value != SortOrder.None; }
        public new bool Focus() => list.Focus();
        public int IndexFromPoint(Point p) => list.IndexFromPoint(p);
        public Rectangle GetItemRectangle(int index) => list.GetItemRectangle(index);
        public string GetItemText(int index) => list.GetItemText(list.Items[index]);
        public object GetItem(int index) => list.Items[index];
        public object GetItemValue(int index) { var i = list.Items[index]; return i is ListBoxItem li ? li.Value : i is CheckedListBoxItem ci ? ci.Value : i; }
        public void SetSelected(int index, bool value) => list.SetSelected(index, value);
        public bool GetSelected(int index) => list.GetSelected(index);
        public void UnSelectAll() => list.ClearSelected();
        public void SelectAll() { for (int i = 0; i < list.Items.Count; i++) list.SetSelected(i, true); }
        public void BeginUpdate() => list.BeginUpdate();
        public void EndUpdate() => list.EndUpdate();
        public void Refresh(bool items) { list.Refresh(); }
    }

    public class ListBoxControl : BaseListBoxControl { }

    public class ListBoxControlContextButtonCustomizeEventArgs : EventArgs
    {
        public ListBoxControlContextButtonCustomizeEventArgs(int index, object item, ContextItem contextItem) { Index = index; Item = item; ContextItem = contextItem; }
        public int Index { get; }
        public object Item { get; }
        public ContextItem ContextItem { get; }
    }
    public delegate void ListBoxControlContextButtonCustomizeEventHandler(object sender, ListBoxControlContextButtonCustomizeEventArgs e);

    /// <summary>A list of check boxes (an owner-drawn list) with ItemChecking (cancellable) and ItemCheck events; with a
    /// DataSource, the rows are the items and CheckMember names the row property that holds the check state.</summary>
    public class BaseCheckedListBoxControl : BaseListBoxControl
    {
        readonly CheckedListBoxItemCollection items = new CheckedListBoxItemCollection();
        object dataSource; string checkMember = "";
        public BaseCheckedListBoxControl()
        {
            list.DrawMode = DrawMode.OwnerDrawFixed;
            items.CollectionChanged += (s, e) => Fill();
            items.ItemCheckStateChanged += (s, e) => { int i = items.IndexOf(s); if (i >= 0) { WriteBack(i); list.Invalidate(list.GetItemRectangle(i)); ItemCheck?.Invoke(this, new ItemCheckEventArgs(i, items[i].CheckState)); } };
            list.MouseClick += (s, e) =>
            {
                int i = list.IndexFromPoint(e.Location);
                if (i < 0 || e.Button != MouseButtons.Left) return;
                var r = list.GetItemRectangle(i);
                if (CheckOnClick || e.X < r.X + 18) Toggle(i);
            };
            list.KeyDown += (s, e) => { if (e.KeyCode == Keys.Space && list.SelectedIndex >= 0) { Toggle(list.SelectedIndex); e.Handled = true; } };
        }
        public new CheckedListBoxItemCollection Items => items;
        public new ViewInfo.CheckedListBoxViewInfo GetViewInfo() => new ViewInfo.CheckedListBoxViewInfo(this);
        internal ListBox InnerList => list;
        public bool CheckOnClick { get; set; }
        /// <summary>
        /// CheckMode is never read in this stub, so with Single several items can stay checked;
        /// DevExpress then keeps at most one item checked.
        /// </summary>
        public CheckMode CheckMode { get; set; }
        public DefaultBoolean ShowToolTipForTrimmedText { get; set; }
        public event ItemCheckEventHandler ItemCheck;
        public event ItemCheckingEventHandler ItemChecking;
        public event MeasureItemEventHandler MeasureItem;
        public IList<CheckedListBoxItem> CheckedItems => items.GetCheckedItems();
        public int CheckedItemsCount => items.GetCheckedItems().Count;
        public List<int> CheckedIndices { get { var l = new List<int>(); for (int i = 0; i < items.Count; i++) if (items[i].Checked) l.Add(i); return l; } }
        public bool GetItemChecked(int index) => items[index].Checked;
        public CheckState GetItemCheckState(int index) => items[index].CheckState;
        public void SetItemChecked(int index, bool value) => items[index].Checked = value;
        public void SetItemCheckState(int index, CheckState value) => items[index].CheckState = value;
        public bool GetItemEnabled(int index) => items[index].Enabled;
        public void SetItemEnabled(int index, bool value) { items[index].Enabled = value; list.Invalidate(); }
        public void CheckAll() { foreach (CheckedListBoxItem i in items) if (i.Enabled) i.Checked = true; }
        public void UnCheckAll() { foreach (CheckedListBoxItem i in items) if (i.Enabled) i.Checked = false; }
        /// <summary>The user's check of an item: ItemChecking may cancel or change it.</summary>
        void Toggle(int index)
        {
            var item = items[index];
            if (!item.Enabled || !Enabled) return;
            var next = item.CheckState == CheckState.Checked ? CheckState.Unchecked : CheckState.Checked;
            var a = new ItemCheckingEventArgs(index, next, item.CheckState);
            ItemChecking?.Invoke(this, a);
            if (a.Cancel) return;
            item.CheckState = a.NewValue;
        }
        public new object DataSource { get => dataSource; set { dataSource = value; FillFromDataSource(); } }
        public string CheckMember { get => checkMember; set { checkMember = value ?? ""; FillFromDataSource(); } }
        static object Prop(object row, string member) { if (row == null || string.IsNullOrEmpty(member)) return null; var p = TypeDescriptor.GetProperties(row)[member]; return p?.GetValue(row); }
        void FillFromDataSource()
        {
            if (dataSource == null) return;
            items.BeginUpdate(); items.Clear();
            var rows = dataSource as System.Collections.IEnumerable ?? (dataSource as IListSource)?.GetList();
            if (rows != null)
                foreach (var r in rows)
                {
                    var disp = string.IsNullOrEmpty(DisplayMember) ? Convert.ToString(r) : Convert.ToString(Prop(r, DisplayMember));
                    items.Add(new CheckedListBoxItem(r, disp, Prop(r, checkMember) is bool b && b ? CheckState.Checked : CheckState.Unchecked));
                }
            items.EndUpdate();
        }
        void WriteBack(int i)
        {
            if (dataSource == null || string.IsNullOrEmpty(checkMember)) return;
            var row = items[i].Value; var p = row == null ? null : TypeDescriptor.GetProperties(row)[checkMember];
            if (p != null && !p.IsReadOnly && p.PropertyType == typeof(bool)) p.SetValue(row, items[i].Checked);
        }
        void Fill()
        {
            list.BeginUpdate();
            list.Items.Clear();
            foreach (CheckedListBoxItem i in items) list.Items.Add(i);
            // In this stub every item gets one height, the largest asked for by any MeasureItem
            // call (at least 17, at most 255 as a WinForms ListBox allows); DevExpress gives each
            // item its own measured height.
            int h = Math.Max(Font.Height + 2, 17);
            if (MeasureItem != null)
                using (var g = list.CreateGraphics())
                    for (int i = 0; i < items.Count; i++) { var e = new MeasureItemEventArgs(g, i, Font.Height + 2); MeasureItem(this, e); h = Math.Max(h, e.ItemHeight); }
            list.ItemHeight = Math.Min(255, h);
            list.EndUpdate();
        }
        /// <summary>Draws an item: check box, then its text.</summary>
        internal override void DrawItemDefault(ListBoxDrawItemEventArgs e)
        {
            var item = items[e.Index];
            bool sel = (e.State & DrawItemState.Selected) != 0;
            e.Graphics.FillRectangle(sel ? SystemBrushes.Highlight : SystemBrushes.Window, e.Bounds);
            var glyph = new Rectangle(e.Bounds.X + 2, e.Bounds.Y + (e.Bounds.Height - 13) / 2, 13, 13);
            ControlPaint.DrawCheckBox(e.Graphics, glyph, (item.CheckState == CheckState.Checked ? ButtonState.Checked : item.CheckState == CheckState.Indeterminate ? ButtonState.Checked | ButtonState.Inactive : ButtonState.Normal) | (item.Enabled && Enabled ? 0 : ButtonState.Inactive) | ButtonState.Flat);
            var tr = new Rectangle(glyph.Right + 4, e.Bounds.Y, e.Bounds.Right - glyph.Right - 4, e.Bounds.Height);
            TextRenderer.DrawText(e.Graphics, item.ToString(), e.Appearance.Font, tr, !item.Enabled ? SystemColors.GrayText : sel ? SystemColors.HighlightText : SystemColors.WindowText, TextFormatFlags.VerticalCenter | TextFormatFlags.Left | TextFormatFlags.EndEllipsis | TextFormatFlags.NoPrefix);
        }
    }
    public class CheckedListBoxControl : BaseCheckedListBoxControl { }

    public class VScrollBar : System.Windows.Forms.VScrollBar { public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel(null); }
    public class HScrollBar : System.Windows.Forms.HScrollBar { public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel(null); }

    /// <summary>Message boxes, shown with the WinForms MessageBox.</summary>
    public static class XtraMessageBox
    {
        public static bool AllowCustomLookAndFeel { get; set; }
        public static bool UseSkinPaddings { get; set; } = true;
        public static bool AllowHtmlText { get; set; }
        public static bool SmartTextWrap { get; set; }
        /// <summary>
        /// These overloads show the plain WinForms MessageBox, so AllowCustomLookAndFeel,
        /// UseSkinPaddings, AllowHtmlText and SmartTextWrap have no effect in this stub; DevExpress
        /// shows its own skinned box and can render HTML text in it.
        /// </summary>
        public static DialogResult Show(string text) => MessageBox.Show(text);
        public static DialogResult Show(string text, string caption) => MessageBox.Show(text, caption);
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons) => MessageBox.Show(text, caption, buttons);
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon) => MessageBox.Show(text, caption, buttons, icon);
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton def) => MessageBox.Show(text, caption, buttons, icon, def);
        // The owner may be another program's window (Excel's): as a Windows message box does, the box then shows unowned.
        static IWin32Window Own(IWin32Window owner) => owner != null && Control.FromHandle(owner.Handle) != null ? owner : null;
        public static DialogResult Show(IWin32Window owner, string text) => MessageBox.Show(Own(owner), text);
        public static DialogResult Show(IWin32Window owner, string text, string caption) => MessageBox.Show(Own(owner), text, caption);
        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons) => MessageBox.Show(Own(owner), text, caption, buttons);
        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon) => MessageBox.Show(Own(owner), text, caption, buttons, icon);
        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton def) => MessageBox.Show(Own(owner), text, caption, buttons, icon, def);
    }
}

namespace DevExpress.XtraEditors.ButtonPanel
{
    /// <summary>A header button of a group box.</summary>
    public interface IBaseButton
    {
        IButtonProperties Properties { get; }
        bool? IsChecked { get; }
    }
    public interface IButtonProperties
    {
        string Caption { get; set; }
        bool Checked { get; set; }
        bool Enabled { get; set; }
        bool Visible { get; set; }
        bool UseCaption { get; set; }
        object Tag { get; set; }
        string ToolTip { get; set; }
        XtraBars.Docking2010.ButtonStyle Style { get; set; }
        ImageCollectionImageOptions ImageOptions { get; }
    }
}

namespace DevExpress.XtraEditors.ButtonsPanelControl
{
    public class ButtonImageOptions : ImageCollectionImageOptions { }

    public class BaseButtonProperties : ButtonPanel.IButtonProperties
    {
        public string Caption { get; set; }
        public bool Checked { get; set; }
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public bool UseCaption { get; set; } = true;
        public object Tag { get; set; }
        public string ToolTip { get; set; }
        public int Width { get; set; } = -1;
        public int GroupIndex { get; set; } = -1;
        public XtraBars.Docking2010.ButtonStyle Style { get; set; }
        public SuperToolTip SuperTip { get; set; }
        public ButtonImageOptions ImageOptions { get; set; } = new ButtonImageOptions();
        ImageCollectionImageOptions ButtonPanel.IButtonProperties.ImageOptions => ImageOptions;
    }

    public class GroupBoxButton : ButtonPanel.IBaseButton
    {
        public GroupBoxButton() { }
        public GroupBoxButton(string caption) { Properties.Caption = caption; }
        public GroupBoxButton(string caption, bool visible, ButtonImageOptions imageOptions, XtraBars.Docking2010.ButtonStyle style, string toolTip, int width, bool enabled, SuperToolTip superTip, bool useCaption, bool isChecked, bool visible2, object tag, int groupIndex)
        {
            var p = Properties;
            p.Caption = caption; p.ImageOptions = imageOptions ?? new ButtonImageOptions(); p.Style = style; p.ToolTip = toolTip; p.Width = width; p.Enabled = enabled;
            p.SuperTip = superTip; p.UseCaption = useCaption; p.Checked = isChecked; p.Visible = visible && visible2; p.Tag = tag; p.GroupIndex = groupIndex;
        }
        public BaseButtonProperties Properties { get; } = new BaseButtonProperties();
        ButtonPanel.IButtonProperties ButtonPanel.IBaseButton.Properties => Properties;
        /// <summary>The check state of a check button (no value for a push button).</summary>
        public bool? IsChecked => Properties.Style == XtraBars.Docking2010.ButtonStyle.CheckButton ? Properties.Checked : (bool?)null;
        public string Caption { get => Properties.Caption; set => Properties.Caption = value; }
    }

    public class BaseButtonCollection : System.Collections.CollectionBase
    {
        public event CollectionChangeEventHandler CollectionChanged;
        public ButtonPanel.IBaseButton this[int index] => (ButtonPanel.IBaseButton)List[index];
        /// <summary>Adds a button; false when it is already in the collection.</summary>
        public bool Add(ButtonPanel.IBaseButton b) { if (List.Contains(b)) return false; List.Add(b); return true; }
        public void AddRange(ButtonPanel.IBaseButton[] bs) { foreach (var b in bs) List.Add(b); }
        protected override void OnInsertComplete(int index, object value) => CollectionChanged?.Invoke(this, new CollectionChangeEventArgs(CollectionChangeAction.Add, value));
        protected override void OnRemoveComplete(int index, object value) => CollectionChanged?.Invoke(this, new CollectionChangeEventArgs(CollectionChangeAction.Remove, value));
    }
}
