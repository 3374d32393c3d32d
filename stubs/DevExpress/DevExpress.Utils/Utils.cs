// Stand-in for DevExpress DevExpress.Utils (appearance, alignment, tooltips, formats), built on System.Windows.Forms.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.Utils
{
    /// <summary>
    /// Provides WinForms-based versions of the DevExpress appearance, text layout, formatting,
    /// tooltip, SVG image and painting types. Appearance values are turned into a GDI+ StringFormat
    /// or TextFormatFlags, and into brushes kept by GraphicsCache. ToolTipController hooks the
    /// mouse events of its client controls and asks GetActiveObjectInfo which object is under the
    /// cursor. It shows that object's text through one shared System.Windows.Forms.ToolTip. SVG
    /// images are held as Svg library documents and rendered to bitmaps on request.
    /// </summary>
    public enum DefaultBoolean { True, False, Default }
    public enum HorzAlignment { Default, Near, Center, Far }
    public enum VertAlignment { Default, Top, Center, Bottom }
    public enum WordWrap { Default, Wrap, NoWrap }
    public enum Trimming { Default, None, Character, Word, EllipsisCharacter, EllipsisWord, EllipsisPath }
    public enum HKeyPrefix { Default, None, Show, Hide }
    public enum GroupElementLocation { Default, BeforeText, AfterText }
    public enum GroupStyle { Default, Standard, Light, Title, Card }
    public enum FormatType { None, Numeric, DateTime, Custom }
    public enum ToolTipStyle { Default, Windows7, WindowsXP }
    public enum ToolTipIconType { None, Application, Asterisk, Error, Exclamation, Hand, Information, Question, Warning, WindLogo }
    public enum ToolTipType { Default, Standard, SuperTip, Flyout }
    public enum ToolTipLocation { Default, BottomLeft, BottomCenter, BottomRight, TopLeft, TopCenter, TopRight, LeftTop, LeftCenter, LeftBottom, RightTop, RightCenter, RightBottom }
    public enum SvgImageColorizationMode { Default, None, CommonPalette, Full }
    public enum EditorShowMode { Default, MouseDown, MouseUp, Click, MouseDownFocused }
    public enum Locations { Default, Left, Top, Right, Bottom }

    public struct PointFloat
    {
        public PointFloat(float x, float y) { X = x; Y = y; }
        public PointFloat(PointF p) { X = p.X; Y = p.Y; }
        public float X { get; set; }
        public float Y { get; set; }
        public PointF ToPointF() { return new PointF(X, Y); }
        public static implicit operator PointF(PointFloat p) { return new PointF(p.X, p.Y); }
        public static implicit operator PointFloat(PointF p) { return new PointFloat(p); }
        public override string ToString() { return "{X=" + X + ", Y=" + Y + "}"; }
    }

    /// <summary>Text layout settings of an appearance.</summary>
    public class TextOptions
    {
        readonly AppearanceObject owner;
        HorzAlignment h; VertAlignment v; WordWrap w; Trimming t; HKeyPrefix k;
        public TextOptions() { }
        internal TextOptions(AppearanceObject o) { owner = o; }
        void Set() { if (owner != null) { owner.Options.UseTextOptions = true; owner.OnChanged(); } }
        public HorzAlignment HAlignment { get => h; set { h = value; Set(); } }
        public VertAlignment VAlignment { get => v; set { v = value; Set(); } }
        public WordWrap WordWrap { get => w; set { w = value; Set(); } }
        public Trimming Trimming { get => t; set { t = value; Set(); } }
        public HKeyPrefix HotkeyPrefix { get => k; set { k = value; Set(); } }
        public void Assign(TextOptions o) { h = o.h; v = o.v; w = o.w; t = o.t; k = o.k; }
        public void Reset() { h = 0; v = 0; w = 0; t = 0; k = 0; }
        public StringFormat GetStringFormat()
        {
            var f = new StringFormat();
            f.Alignment = h == HorzAlignment.Center ? StringAlignment.Center : h == HorzAlignment.Far ? StringAlignment.Far : StringAlignment.Near;
            f.LineAlignment = v == VertAlignment.Top ? StringAlignment.Near : v == VertAlignment.Bottom ? StringAlignment.Far : StringAlignment.Center;
            if (w != WordWrap.Wrap) f.FormatFlags |= StringFormatFlags.NoWrap;
            f.Trimming = t == Trimming.EllipsisCharacter ? StringTrimming.EllipsisCharacter : t == Trimming.EllipsisWord ? StringTrimming.EllipsisWord
                : t == Trimming.EllipsisPath ? StringTrimming.EllipsisPath : t == Trimming.Word ? StringTrimming.Word : StringTrimming.Character;
            f.HotkeyPrefix = k == HKeyPrefix.Hide ? System.Drawing.Text.HotkeyPrefix.Hide : k == HKeyPrefix.None ? System.Drawing.Text.HotkeyPrefix.None : System.Drawing.Text.HotkeyPrefix.Show;
            return f;
        }
        public TextFormatFlags GetTextFormatFlags()
        {
            var f = TextFormatFlags.Default;
            f |= h == HorzAlignment.Center ? TextFormatFlags.HorizontalCenter : h == HorzAlignment.Far ? TextFormatFlags.Right : TextFormatFlags.Left;
            f |= v == VertAlignment.Top ? TextFormatFlags.Top : v == VertAlignment.Bottom ? TextFormatFlags.Bottom : TextFormatFlags.VerticalCenter;
            f |= w == WordWrap.Wrap ? TextFormatFlags.WordBreak : TextFormatFlags.SingleLine;
            if (t == Trimming.EllipsisCharacter || t == Trimming.EllipsisWord) f |= TextFormatFlags.EndEllipsis;
            return f;
        }
    }

    /// <summary>Which appearance settings are in force.</summary>
    public class AppearanceOptions
    {
        public bool UseBackColor { get; set; }
        public bool UseForeColor { get; set; }
        public bool UseFont { get; set; }
        public bool UseBorderColor { get; set; }
        public bool UseTextOptions { get; set; }
        public bool UseImage { get; set; }
        public void Assign(AppearanceOptions o) { UseBackColor = o.UseBackColor; UseForeColor = o.UseForeColor; UseFont = o.UseFont; UseBorderColor = o.UseBorderColor; UseTextOptions = o.UseTextOptions; UseImage = o.UseImage; }
        public void Reset() { UseBackColor = UseForeColor = UseFont = UseBorderColor = UseTextOptions = UseImage = false; }
    }

    /// <summary>Colors, font and text options of a painted element; setting a value switches its Use* option on.</summary>
    public class AppearanceObject : IDisposable
    {
        Color back, back2, fore, border; Font font; Image image;
        public AppearanceObject() { Options = new AppearanceOptions(); TextOptions = new TextOptions(this); }
        public AppearanceObject(AppearanceObject parent) : this() { if (parent != null) Assign(parent); }
        public event EventHandler Changed;
        internal void OnChanged() { if (updating == 0) Changed?.Invoke(this, EventArgs.Empty); }
        public AppearanceOptions Options { get; }
        public TextOptions TextOptions { get; }
        public Color BackColor { get => back; set { back = value; Options.UseBackColor = !value.IsEmpty; OnChanged(); } }
        public Color BackColor2 { get => back2; set { back2 = value; OnChanged(); } }
        public Color ForeColor { get => fore; set { fore = value; Options.UseForeColor = !value.IsEmpty; OnChanged(); } }
        public Color BorderColor { get => border; set { border = value; Options.UseBorderColor = !value.IsEmpty; OnChanged(); } }
        public Font Font { get { var f = font ?? Control.DefaultFont; return delta == 0 || (f.Style & delta) == delta ? f : new Font(f, f.Style | delta); } set { font = value; Options.UseFont = value != null; OnChanged(); } }
        public Image Image { get => image; set { image = value; Options.UseImage = value != null; OnChanged(); } }
        public System.Drawing.Drawing2D.LinearGradientMode GradientMode { get; set; }
        FontStyle delta;
        /// <summary>Styles added to the font (bold, italic...).</summary>
        public FontStyle FontStyleDelta { get => delta; set { delta = value; OnChanged(); } }
        int updating;
        public void BeginUpdate() { updating++; }
        public void EndUpdate() { if (--updating <= 0) { updating = 0; OnChanged(); } }
        public Brush GetForeBrush(Drawing.GraphicsCache cache) => cache.GetSolidBrush(Options.UseForeColor && !fore.IsEmpty ? fore : SystemColors.ControlText);
        public Brush GetBackBrush(Drawing.GraphicsCache cache) => cache.GetSolidBrush(Options.UseBackColor && !back.IsEmpty ? back : SystemColors.Control);
        public HorzAlignment HAlignment => TextOptions.HAlignment;
        public Font GetFont() { return Font; }
        public Color GetBackColor() { return back; }
        public Color GetForeColor() { return fore; }
        public StringFormat GetStringFormat() { return TextOptions.GetStringFormat(); }
        public void Assign(AppearanceObject o)
        {
            if (o == null) return;
            back = o.back; back2 = o.back2; fore = o.fore; border = o.border; font = o.font; image = o.image;
            Options.Assign(o.Options); TextOptions.Assign(o.TextOptions); OnChanged();
        }
        public void Reset() { back = back2 = fore = border = Color.Empty; font = null; image = null; Options.Reset(); TextOptions.Reset(); OnChanged(); }
        public SizeF CalcTextSize(Graphics g, string text, int width) { return g.MeasureString(text ?? "", Font, width <= 0 ? int.MaxValue : width, GetStringFormat()); }
        public SizeF CalcTextSize(Drawing.GraphicsCache cache, string text, int width) => CalcTextSize(cache.Graphics, text, width);
        public void DrawString(Drawing.GraphicsCache cache, string text, Rectangle bounds)
        {
            using (var b = new SolidBrush(fore.IsEmpty ? SystemColors.ControlText : fore)) cache.Graphics.DrawString(text, Font, b, bounds, GetStringFormat());
        }
        public void FillRectangle(Drawing.GraphicsCache cache, Rectangle bounds)
        {
            using (var b = new SolidBrush(back.IsEmpty ? SystemColors.Control : back)) cache.Graphics.FillRectangle(b, bounds);
        }
        public void Dispose() { }
        /// <summary>Applies the set values to a WinForms control.</summary>
        internal void ApplyTo(Control c)
        {
            if (Options.UseBackColor && !back.IsEmpty) c.BackColor = back;
            if (Options.UseForeColor && !fore.IsEmpty) c.ForeColor = fore;
            if (Options.UseFont && font != null) c.Font = font;
        }
    }

    public class AppearanceObjectEx : AppearanceObject { }

    public class AppearanceDefault
    {
        public AppearanceDefault() { }
        public AppearanceDefault(Color fore, Color back) { ForeColor = fore; BackColor = back; }
        public Color ForeColor { get; set; }
        public Color BackColor { get; set; }
        public Font Font { get; set; }
    }

    public class FormatInfo
    {
        public FormatType FormatType { get; set; }
        public string FormatString { get; set; } = "";
        public IFormatProvider Format { get; set; }
        public string GetDisplayText(object val)
        {
            if (val == null || val is DBNull) return "";
            if (string.IsNullOrEmpty(FormatString) || FormatType == FormatType.None) return Convert.ToString(val);
            return FormatString.Contains("{") ? string.Format(Format, FormatString, val) : (val is IFormattable f ? f.ToString(FormatString, Format) : val.ToString());
        }
    }

    // ------------------------------------------------------------ tooltips
    public class BaseToolTipItem { }
    public class ToolTipItem : BaseToolTipItem
    {
        public string Text { get; set; }
        public Image Image { get; set; }
        public Svg.SvgImage SvgImage { get; set; }
        public bool AllowHtmlText { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
    }
    public class ToolTipTitleItem : ToolTipItem { }
    public class ToolTipSeparatorItem : BaseToolTipItem { }
    public class ToolTipItemCollection : List<BaseToolTipItem>
    {
        public ToolTipItem Add(string text) { var i = new ToolTipItem { Text = text }; Add(i); return i; }
    }

    /// <summary>A tooltip made of title and text items.</summary>
    public class SuperToolTip
    {
        public ToolTipItemCollection Items { get; } = new ToolTipItemCollection();
        public DefaultBoolean AllowHtmlText { get; set; }
        public int MaxWidth { get; set; }
        public bool FixedTooltipWidth { get; set; }
        public bool IsEmpty => Items.Count == 0;
        /// <summary>
        /// Only the title and contents are added and the footer is left out, unlike DevExpress,
        /// which also adds the footer item when it has text.
        /// </summary>
        public void Setup(SuperToolTipSetupArgs args)
        {
            Items.Clear();
            if (!string.IsNullOrEmpty(args.Title.Text)) Items.Add(args.Title);
            if (!string.IsNullOrEmpty(args.Contents.Text)) Items.Add(args.Contents);
        }
        public override string ToString()
        {
            var parts = new List<string>();
            foreach (var i in Items) if (i is ToolTipItem t && !string.IsNullOrEmpty(t.Text)) parts.Add(t.Text);
            return string.Join(Environment.NewLine, parts);
        }
    }
    public class SuperToolTipSetupArgs
    {
        public ToolTipTitleItem Title { get; } = new ToolTipTitleItem();
        public ToolTipItem Contents { get; } = new ToolTipItem();
        public ToolTipTitleItem Footer { get; } = new ToolTipTitleItem();
    }

    /// <summary>Describes the tooltip to show for an object under the mouse.</summary>
    public class ToolTipControlInfo
    {
        public ToolTipControlInfo() { }
        public ToolTipControlInfo(object obj, string text) { Object = obj; Text = text; }
        public ToolTipControlInfo(object obj, string text, string title) : this(obj, text) { Title = title; }
        public ToolTipControlInfo(object obj, string text, bool immediate, ToolTipIconType icon) : this(obj, text) { ImmediateToolTip = immediate; IconType = icon; }
        public ToolTipControlInfo(object obj, string text, string title, ToolTipIconType icon) : this(obj, text, title) { IconType = icon; }
        public ToolTipControlInfo(object obj, string text, string title, bool immediate, ToolTipIconType icon, DefaultBoolean allowHtml) : this(obj, text, title) { ImmediateToolTip = immediate; IconType = icon; AllowHtmlText = allowHtml; }
        public object Object { get; set; }
        public string Text { get; set; }
        public string Title { get; set; }
        public bool ImmediateToolTip { get; set; }
        public ToolTipIconType IconType { get; set; }
        public ToolTipType ToolTipType { get; set; }
        public ToolTipLocation ToolTipLocation { get; set; }
        public DefaultBoolean AllowHtmlText { get; set; }
        public SuperToolTip SuperTip { get; set; }
        public Point ToolTipPosition { get; set; } = new Point(-10000, -10000);
        public ToolTipAnchor ToolTipAnchor { get; set; }
        public Image ToolTipImage { get; set; }
        public int Interval { get; set; } = -1;
        public bool HideHintOnMouseMove { get; set; }
    }
    public enum ToolTipAnchor { Default, Cursor, Object }

    public class ToolTipControllerGetActiveObjectInfoEventArgs : EventArgs
    {
        public ToolTipControllerGetActiveObjectInfoEventArgs(Control control, object selectedObject, ToolTipControlInfo info, Point pos)
        { SelectedControl = control; SelectedObject = selectedObject; Info = info; ControlMousePosition = pos; }
        public Control SelectedControl { get; }
        public object SelectedObject { get; set; }
        public ToolTipControlInfo Info { get; set; }
        public Point ControlMousePosition { get; }
    }
    public delegate void ToolTipControllerGetActiveObjectInfoEventHandler(object sender, ToolTipControllerGetActiveObjectInfoEventArgs e);

    public class ToolTipControllerShowEventArgs : EventArgs
    {
        public ToolTipControllerShowEventArgs() { }
        public ToolTipControllerShowEventArgs(Control control, object obj, string text) { SelectedControl = control; SelectedObject = obj; ToolTip = text; }
        public Control SelectedControl { get; set; }
        public object SelectedObject { get; set; }
        public string ToolTip { get; set; }
        public string Title { get; set; }
        public ToolTipType ToolTipType { get; set; }
        public SuperToolTip SuperTip { get; set; }
        public ToolTipLocation ToolTipLocation { get; set; }
        public ToolTipIconType IconType { get; set; }
        public bool AllowHtmlText { get; set; }
        public bool ShowBeak { get; set; }
        public int AutoHide { get; set; }
    }

    /// <summary>Shows hints for the controls it serves, over a WinForms ToolTip; asks the GetActiveObjectInfo event for
    /// controls that describe parts of themselves.</summary>
    public class ToolTipController : Component
    {
        static ToolTipController def;
        public static ToolTipController DefaultController => def ?? (def = new ToolTipController());
        readonly ToolTip tip = new ToolTip();
        readonly Dictionary<Control, string> texts = new Dictionary<Control, string>();
        readonly HashSet<Control> hooked = new HashSet<Control>();
        object lastObject;
        public ToolTipController() { }
        public ToolTipController(IContainer container) : this() { container?.Add(this); }
        public event ToolTipControllerGetActiveObjectInfoEventHandler GetActiveObjectInfo;
        public event EventHandler BeforeShow;
        public int AutoPopDelay { get => tip.AutoPopDelay; set => tip.AutoPopDelay = value; }
        public int InitialDelay { get => tip.InitialDelay; set => tip.InitialDelay = value; }
        public int ReshowDelay { get => tip.ReshowDelay; set => tip.ReshowDelay = value; }
        public bool Active { get => tip.Active; set => tip.Active = value; }
        public bool AllowHtmlText { get; set; }
        public bool Rounded { get; set; }
        public bool ShowBeak { get; set; }
        public bool KeepWhileHovered { get; set; }
        public ToolTipStyle ToolTipStyle { get; set; }
        public ToolTipType ToolTipType { get; set; }
        public ToolTipLocation ToolTipLocation { get; set; }
        public ToolTipIconType IconType { get; set; }
        /// <summary>
        /// Neither appearance is ever applied to the WinForms ToolTip, so hints use system colors
        /// and fonts, unlike DevExpress, which paints hints with these appearances.
        /// </summary>
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public AppearanceObject AppearanceTitle { get; } = new AppearanceObject();

        public void SetToolTip(Control c, string text) { texts[c] = text; tip.SetToolTip(c, text); }
        public string GetToolTip(Control c) { return texts.TryGetValue(c, out var s) ? s : null; }
        /// <summary>
        /// The control argument is ignored. The title goes on the one shared ToolTip and so applies
        /// to every later hint, unlike DevExpress, which keeps a title per control.
        /// </summary>
        public void SetTitle(Control c, string title) { tip.ToolTipTitle = title; }
        /// <summary>
        /// The super tip is flattened into its item texts, one per line, and shown as a plain hint,
        /// unlike DevExpress, which draws each item with its own layout and appearance.
        /// </summary>
        public void SetSuperTip(Control c, SuperToolTip st) { SetToolTip(c, st?.ToString()); }
        /// <summary>
        /// This sets the controller-wide icon type and ignores the control, unlike DevExpress,
        /// which stores the icon per control. No icon is drawn here, since IconType is never passed
        /// to the ToolTip.
        /// </summary>
        public void SetToolTipIconType(Control c, ToolTipIconType t) { IconType = t; }
        /// <summary>
        /// The body is empty in this stub. DevExpress stores the HTML setting per control, while
        /// here text is always shown as plain text, tags included.
        /// </summary>
        public void SetAllowHtmlText(Control c, DefaultBoolean v) { }

        /// <summary>Makes the controller ask GetActiveObjectInfo when the mouse moves over the control.</summary>
        public void AddClientControl(Control c)
        {
            if (c == null || !hooked.Add(c)) return;
            c.MouseMove += (s, e) => OnClientMouseMove(c, e.Location);
            c.MouseLeave += (s, e) => { lastObject = null; tip.Hide(c); };
        }
        /// <summary>
        /// This only drops the control from the hooked set. Its mouse handlers stay attached, so it
        /// keeps raising GetActiveObjectInfo, unlike DevExpress, where a removed control gets no
        /// further hints.
        /// </summary>
        public void RemoveClientControl(Control c) { hooked.Remove(c); }

        void OnClientMouseMove(Control c, Point p)
        {
            if (GetActiveObjectInfo == null) return;
            var args = new ToolTipControllerGetActiveObjectInfoEventArgs(c, null, null, p);
            GetActiveObjectInfo(this, args);
            var info = args.Info;
            if (info == null) { if (lastObject != null) { tip.Hide(c); lastObject = null; } return; }
            if (Equals(info.Object, lastObject)) return;
            lastObject = info.Object;
            ShowHint(info, c, new Point(p.X + 12, p.Y + 18));
        }

        void ShowHint(ToolTipControlInfo info, Control c, Point clientPoint)
        {
            // The event is raised with no event data, so handlers cannot change the hint's text,
            // title or type as they can with the show arguments DevExpress passes.
            BeforeShow?.Invoke(this, EventArgs.Empty);
            string text = info.SuperTip != null ? info.SuperTip.ToString() : info.Text;
            tip.ToolTipTitle = info.Title ?? "";
            if (string.IsNullOrEmpty(text)) return;
            tip.Show(text, c, clientPoint, AutoPopDelay > 0 ? AutoPopDelay : 5000);
        }
        public void ShowHint(ToolTipControlInfo info)
        {
            var c = Form.ActiveForm;
            if (c == null) return;
            ShowHint(info, c, c.PointToClient(Cursor.Position));
        }
        public void ShowHint(string text, Point screenPoint)
        {
            var c = Form.ActiveForm; if (c == null) return;
            tip.Show(text, c, c.PointToClient(screenPoint), AutoPopDelay > 0 ? AutoPopDelay : 5000);
        }
        /// <summary>
        /// The location argument is ignored and the hint always appears 12 by 18 pixels below and
        /// right of the cursor, unlike DevExpress, which places the hint by the given location.
        /// </summary>
        public void ShowHint(string text, string title, ToolTipLocation location)
        {
            var c = Form.ActiveForm; if (c == null) return;
            tip.ToolTipTitle = title ?? "";
            tip.Show(text, c, c.PointToClient(new Point(Cursor.Position.X + 12, Cursor.Position.Y + 18)), AutoPopDelay > 0 ? AutoPopDelay : 5000);
        }
        public void ShowHint(string text, string title, Point screenPoint)
        {
            var c = Form.ActiveForm; if (c == null) return;
            tip.ToolTipTitle = title ?? "";
            tip.Show(text, c, c.PointToClient(new Point(screenPoint.X + 12, screenPoint.Y + 18)), AutoPopDelay > 0 ? AutoPopDelay : 5000);
        }
        public void ShowHint(ToolTipControllerShowEventArgs e, Point screenPoint)
        {
            var c = e.SelectedControl ?? Form.ActiveForm; if (c == null) return;
            tip.ToolTipTitle = e.Title ?? "";
            tip.Show(e.SuperTip?.ToString() ?? e.ToolTip, c, c.PointToClient(screenPoint), AutoPopDelay > 0 ? AutoPopDelay : 5000);
        }
        public void HideHint() { foreach (var c in hooked) tip.Hide(c); var f = Form.ActiveForm; if (f != null) tip.Hide(f); lastObject = null; }
        public ToolTipControllerShowEventArgs CreateShowArgs() { return new ToolTipControllerShowEventArgs(); }
        protected override void Dispose(bool disposing) { if (disposing) tip.Dispose(); base.Dispose(disposing); }
    }

    /// <summary>A component-held list of SVG images reached by name or index.</summary>
    public class SvgImageCollection : Component, IEnumerable<Svg.SvgImage>, ISupportInitialize
    {
        readonly List<Svg.SvgImage> list = new List<Svg.SvgImage>();
        readonly List<string> keys = new List<string>();
        public SvgImageCollection() { }
        public SvgImageCollection(IContainer container) { container?.Add(this); }
        public Size ImageSize { get; set; } = new Size(16, 16);
        public void BeginInit() { }
        public void EndInit() { }
        public int Count => list.Count;
        public void Add(string key, Svg.SvgImage image) { keys.Add(key); list.Add(image); }
        public void Add(Svg.SvgImage image) { Add("", image); }
        public Svg.SvgImage this[int i] => list[i];
        public Svg.SvgImage this[string key] { get { int i = keys.IndexOf(key); return i < 0 ? null : list[i]; } }
        public bool ContainsKey(string key) => keys.Contains(key);
        public Image GetImage(int i) => list[i]?.Render(ImageSize);
        public Image GetImage(string key) => this[key]?.Render(ImageSize);
        public IEnumerator<Svg.SvgImage> GetEnumerator() => list.GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => list.GetEnumerator();
    }

    /// <summary>Image options shared by buttons and editors.</summary>
    public class ImageCollectionImageOptions
    {
        public Image Image { get; set; }
        public Svg.SvgImage SvgImage { get; set; }
        public Size SvgImageSize { get; set; }
        public SvgImageColorizationMode SvgImageColorizationMode { get; set; }
        public object Images { get; set; }
        public int ImageIndex { get; set; } = -1;
        public int ImageToTextIndent { get; set; } = -1;
        public bool AllowGlyphSkinning { get; set; }
        public Image GetImage()
        {
            if (Image != null) return Image;
            if (SvgImage == null) return null;
            return SvgImage.Render(SvgImageSize.IsEmpty ? new Size(16, 16) : SvgImageSize);
        }
    }

    public static class DPI { }
}

namespace DevExpress.Utils.Svg
{
    /// <summary>An SVG document (held by the Svg library) that can be drawn at any size.</summary>
    public class SvgImage
    {
        readonly global::Svg.SvgDocument doc;
        public SvgImage(global::Svg.SvgDocument d) { doc = d; }
        public SvgImage(System.IO.Stream s) : this(global::Svg.SvgDocument.Open<global::Svg.SvgDocument>(s)) { }
        public static SvgImage FromFile(string path) { using (var s = System.IO.File.OpenRead(path)) return new SvgImage(s); }
        public static SvgImage FromStream(System.IO.Stream s) { return new SvgImage(s); }
        public static SvgImage FromResources(string name, System.Reflection.Assembly asm)
        {
            // No image under that name (an unnamed or unlisted image): nothing to show, as the manifest lookup itself answers.
            var s = asm.GetManifestResourceStream(name);
            if (s == null) return null;
            using (s) return new SvgImage(s);
        }
        public static implicit operator SvgImage(byte[] data) { using (var m = new System.IO.MemoryStream(data)) return new SvgImage(m); }
        public double Width => doc.Width.Value;
        public double Height => doc.Height.Value;
        public global::Svg.SvgDocument Document => doc;
        public Image Render(Size size) { return size.IsEmpty ? doc.Draw() : doc.Draw(size.Width, size.Height); }
        /// <summary>
        /// The palette and both flags are ignored, so the image keeps its own colors, unlike
        /// DevExpress, which recolors it with the palette. A null size renders at the document's
        /// width and height rounded to whole pixels.
        /// </summary>
        public Image Render(Size? size, object palette, DefaultBoolean a = DefaultBoolean.Default, DefaultBoolean b = DefaultBoolean.Default)
        { return Render(size ?? new Size((int)Math.Round(Width), (int)Math.Round(Height))); }
        public void Save(string path) { doc.Write(path); }
        public void Save(System.IO.Stream s) { doc.Write(s); }
    }

    public class SvgBitmap
    {
        readonly SvgImage image;
        public SvgBitmap(SvgImage img) { image = img; }
        public SvgImage SvgImage => image;
        public Image Render(Size? size, object palette, DefaultBoolean a = DefaultBoolean.Default, DefaultBoolean b = DefaultBoolean.Default)
        { return image.Render(size, palette, a, b); }
        public Image Render(object palette, double scale)
        { return image.Render(new Size((int)Math.Round(image.Width * scale), (int)Math.Round(image.Height * scale))); }
    }

    public static class SvgImageExtension
    {
        public static Image Render(this SvgImage img, Size? size, object palette, DefaultBoolean a, DefaultBoolean b) => img.Render(size, palette, a, b);
    }
}

namespace DevExpress.Utils.Drawing
{
    public enum ObjectState { Normal = 0, Hot = 1, Pressed = 2, Disabled = 4, Selected = 8 }
    public enum ImageLayoutMode { Default, Stretch, ZoomInside, MiddleCenter, TopLeft, Squeeze }

    /// <summary>A Graphics with cached brushes and pens.</summary>
    public class GraphicsCache : IDisposable
    {
        readonly Dictionary<Color, SolidBrush> brushes = new Dictionary<Color, SolidBrush>();
        readonly Dictionary<(Font, FontStyle), Font> fonts = new Dictionary<(Font, FontStyle), Font>();
        public GraphicsCache(Graphics g) { Graphics = g; }
        public GraphicsCache(PaintEventArgs e) { Graphics = e.Graphics; PaintArgs = e; }
        public GraphicsCache(DXPaintEventArgs e) { Graphics = e.Graphics; }
        public Graphics Graphics { get; }
        public PaintEventArgs PaintArgs { get; }
        public Brush GetSolidBrush(Color c) { if (!brushes.TryGetValue(c, out var b)) brushes[c] = b = new SolidBrush(c); return b; }
        /// <summary>
        /// Each call returns a new Pen that the cache neither keeps nor disposes, unlike
        /// DevExpress, whose GraphicsCache keeps its pens and disposes them with itself.
        /// </summary>
        public Pen GetPen(Color c) { return new Pen(c); }
        /// <summary>The font in another style, kept until the cache is disposed.</summary>
        public Font GetFont(Font f, FontStyle style) { if (!fonts.TryGetValue((f, style), out var r)) fonts[(f, style)] = r = new Font(f, style); return r; }
        public Brush GetGradientBrush(Rectangle r, Color c1, Color c2, System.Drawing.Drawing2D.LinearGradientMode mode) => new System.Drawing.Drawing2D.LinearGradientBrush(r.Width > 0 && r.Height > 0 ? r : new Rectangle(r.X, r.Y, 1, 1), c1, c2, mode);
        public Pen GetPen(Color c, int width) { return new Pen(c, width); }
        public void FillRectangle(Brush b, Rectangle r) { Graphics.FillRectangle(b, r); }
        public void FillRectangle(Color c, Rectangle r) { Graphics.FillRectangle(GetSolidBrush(c), r); }
        public void FillRectangle(Brush b, RectangleF r) { Graphics.FillRectangle(b, r); }
        public void DrawRectangle(Pen p, Rectangle r) { Graphics.DrawRectangle(p, r); }
        public void DrawRectangle(Pen p, RectangleF r) { Graphics.DrawRectangle(p, r.X, r.Y, r.Width, r.Height); }
        public void DrawRectangle(Rectangle r, Color c, int width) { using (var p = new Pen(c, width)) Graphics.DrawRectangle(p, r); }
        public void DrawLine(Pen p, Point a, Point b) { Graphics.DrawLine(p, a, b); }
        /// <summary>The skin the painting control uses (empty when none is known).</summary>
        public string ActiveSkinName { get; set; }
        public void FillPath(Brush b, System.Drawing.Drawing2D.GraphicsPath path) { Graphics.FillPath(b, path); }
        public void DrawPath(Pen p, System.Drawing.Drawing2D.GraphicsPath path) { Graphics.DrawPath(p, path); }
        public void FillPolygon(Point[] points, Color c) { Graphics.FillPolygon(GetSolidBrush(c), points); }
        public void FillPolygon(PointF[] points, Color c) { Graphics.FillPolygon(GetSolidBrush(c), points); }
        /// <summary>Draws an SVG image at its own size (grayed for a disabled palette).</summary>
        public void DrawSvgImage(Svg.SvgImage image, Point location, Design.ISvgPaletteProvider palette)
        {
            if (image == null) return;
            using (var img = image.Render(Size.Empty))
            {
                if (palette != null && palette.Disabled) ControlPaint.DrawImageDisabled(Graphics, img, location.X, location.Y, Color.Transparent);
                else Graphics.DrawImage(img, location.X, location.Y, img.Width, img.Height);
            }
        }
        public void DrawLine(int x1, int y1, int x2, int y2, Color c, int width) { DrawLine(new Point(x1, y1), new Point(x2, y2), c, width); }
        public void DrawLine(Point a, Point b, Color c, int width) { using (var p = new Pen(c, width)) Graphics.DrawLine(p, a, b); }
        public void DrawString(string s, Font f, Brush b, Rectangle r, StringFormat sf) { Graphics.DrawString(s, f, b, r, sf); }
        public void DrawString(string s, Font f, Brush b, RectangleF r, StringFormat sf) { Graphics.DrawString(s, f, b, r, sf); }
        public void DrawString(string s, Font f, Color c, Rectangle r, StringFormat sf) { Graphics.DrawString(s, f, GetSolidBrush(c), r, sf); }
        public void DrawImage(Image img, Rectangle r) { Graphics.DrawImage(img, r); }
        public SizeF CalcTextSize(string s, Font f, StringFormat sf, int maxWidth) { return Graphics.MeasureString(s, f, maxWidth, sf); }
        public void Dispose() { foreach (var b in brushes.Values) b.Dispose(); brushes.Clear(); foreach (var f in fonts.Values) f.Dispose(); fonts.Clear(); }
    }
    public class DXPaintEventArgs : EventArgs
    {
        public DXPaintEventArgs(PaintEventArgs e) { Graphics = e.Graphics; ClipRectangle = e.ClipRectangle; }
        public Graphics Graphics { get; }
        public Rectangle ClipRectangle { get; }
    }

    public class GraphicsInfo
    {
        Graphics g; Bitmap bmp;
        public Graphics Graphics => g;
        public Graphics AddGraphics(Graphics graphics)
        {
            if (graphics != null) return g = graphics;
            bmp = new Bitmap(1, 1); return g = Graphics.FromImage(bmp);
        }
        public void ReleaseGraphics() { if (bmp != null) { g?.Dispose(); bmp.Dispose(); bmp = null; } g = null; }
        public GraphicsCache Cache => new GraphicsCache(g);
    }

    public class ObjectInfoArgs
    {
        public ObjectInfoArgs() { }
        public ObjectInfoArgs(GraphicsCache cache) { Cache = cache; }
        public ObjectInfoArgs(GraphicsCache cache, Rectangle bounds, ObjectState state) { Cache = cache; Bounds = bounds; State = state; }
        public GraphicsCache Cache { get; set; }
        public Graphics Graphics => Cache?.Graphics;
        public Rectangle Bounds { get; set; }
        public ObjectState State { get; set; }
        public DevExpress.Utils.Paint.XPaint Paint => DevExpress.Utils.Paint.XPaint.Graphics;
    }
    public class GroupObjectInfoArgs : ObjectInfoArgs
    {
        public string Caption { get; set; }
        public Rectangle CaptionBounds { get; set; }
        public Rectangle CaptionImageBounds { get; set; }
        public Rectangle ControlClientBounds { get; set; }
        public AppearanceObject AppearanceCaption { get; set; } = new AppearanceObject();
    }
}

namespace DevExpress.Utils
{
    public enum ContextItemPanel { Center, Top, Bottom, Left, Right }
    public enum ContextItemPosition { Default, Near, Center, Far }
    public enum ContextItemVisibility { Auto, Visible, Hidden }

    public class ContextItemAlignmentOptions
    {
        public ContextItemPanel Panel { get; set; }
        public ContextItemPosition Position { get; set; }
    }
    public class ContextItemImageOptionsCollection
    {
        public ImageCollectionImageOptions ItemNormal { get; } = new ImageCollectionImageOptions();
        public ImageCollectionImageOptions ItemHovered { get; } = new ImageCollectionImageOptions();
    }

    /// <summary>A small button a list shows over its items.</summary>
    public class ContextItem
    {
        public Guid Id { get; set; }
        public string Name { get; set; }
        public object Tag { get; set; }
        public string ToolTip { get; set; }
        public bool Enabled { get; set; } = true;
        public ContextItemVisibility Visibility { get; set; }
        public ContextItemAlignmentOptions AlignmentOptions { get; } = new ContextItemAlignmentOptions();
        public ContextItemImageOptionsCollection ImageOptionsCollection { get; } = new ContextItemImageOptionsCollection();
        public virtual ContextItem Clone()
        {
            var c = (ContextItem)MemberwiseClone();
            return c;
        }
    }
    public class SimpleContextButton : ContextItem
    {
        public string Caption { get; set; }
    }
    public class ContextItemCollection : List<ContextItem> { }

    public class ContextItemClickEventArgs : EventArgs
    {
        public ContextItemClickEventArgs(ContextItem item, object dataItem, int index) { Item = item; DataItem = dataItem; Index = index; }
        public ContextItem Item { get; }
        public object DataItem { get; }
        public int Index { get; }
    }
    public delegate void ContextItemClickEventHandler(object sender, ContextItemClickEventArgs e);
}

namespace DevExpress.Utils
{
    /// <summary>Mouse event data a handler can mark handled, to stop the control's own processing.</summary>
    public class DXMouseEventArgs : MouseEventArgs
    {
        public DXMouseEventArgs(MouseButtons button, int clicks, int x, int y, int delta) : base(button, clicks, x, y, delta) { }
        public bool Handled { get; set; }
        public bool IsHMouseWheel { get; set; }
        /// <summary>The args as DXMouseEventArgs (the same object when it already is one).</summary>
        public static DXMouseEventArgs GetMouseArgs(MouseEventArgs e) => e as DXMouseEventArgs ?? new DXMouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta);
    }
}

namespace DevExpress.Utils.Paint
{
    /// <summary>The painting helper element painters draw through.</summary>
    public class XPaint
    {
        public static XPaint Graphics { get; } = new XPaint();
        public virtual void FillRectangle(System.Drawing.Graphics g, System.Drawing.Brush brush, System.Drawing.Rectangle r) { g.FillRectangle(brush, r); }
    }
}
