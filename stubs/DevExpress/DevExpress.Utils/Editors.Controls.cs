// Stand-in for DevExpress DevExpress.XtraEditors.Controls (editor buttons, item collections, editor event arguments).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraEditors
{
    public enum PopupCloseMode { Normal, Cancel, Immediate, ButtonClick, CloseUpKey }
}

namespace DevExpress.XtraEditors.Controls
{
    public enum ButtonPredefines { Glyph, Close, Right, Left, Up, Down, Ellipsis, Delete, OK, Plus, Minus, Redo, Undo, Combo, SpinUp, SpinDown, SpinRight, SpinLeft, DropDown, Search, Clear, Separator }
    public enum BorderStyles { Default, NoBorder, Simple, Flat, HotFlat, UltraFlat, Style3D, Office2003 }
    public enum TextEditStyles { Standard, DisableTextEditor, HideTextEditor }
    public enum CheckStyles { Standard, Radio, UserDefined, Style1, Style2, Default = Standard }
    public enum CheckBoxStyle { Default, Custom, CheckBox, Radio, RadioButton, SvgCheckBox1, SvgRadio1, SvgRadioButton1, SvgToggle1, SvgStar1, SvgHeart1, SvgFlag1, SvgThumb1, SvgLock1 }
    public enum EditValueChangedFiringMode { Default, Buffered }
    public enum PictureSizeMode { Clip, Stretch, Zoom, StretchHorizontal, StretchVertical, Squeeze }
    public enum ProgressViewStyle { Broken, Solid }
    public enum CameraMenuItemVisibility { Auto, Always, Never }
    public enum FilterButtonShowMode { Default, SmartTag, Button }
    public enum PopupBorderStyles { Default, NoBorder, Simple, Flat, Style3D, Office2003 }
    public enum ShowDropDown { SingleClick, DoubleClick, Never }
    public enum ResizeMode { Default, FrameResize, LiveResize }
    public enum BestFitMode { None, BestFit, BestFitResizePopup }
    public enum SearchMode { OnlyInPopup, AutoComplete, AutoFilter, AutoSearch }
    public enum PopupFilterMode { Default, StartsWith, Contains }
    public enum HighlightStyle { Default, Skinned, Standard }
    public enum ScrollBarVisibility { Auto, Visible, Hidden }
    public enum TextEditAutoCompleteMode { Default, None, Suggest, Append, SuggestAppend }
    public enum GlyphAlignment { Default, Near, Center, Far }
    public enum DetailLevel { Minimum, Full }

    /// <summary>A button shown in a ButtonEdit; Kind chooses its glyph.</summary>
    public class EditorButton
    {
        string caption = "";
        bool enabled = true, visible = true;
        public EditorButton() : this(ButtonPredefines.Ellipsis) { }
        public EditorButton(ButtonPredefines kind) { Kind = kind; }
        /// <summary>
        /// imageAlignment is ignored in this stub, while DevExpress keeps it to place the button's
        /// image.
        /// </summary>
        public EditorButton(ButtonPredefines kind, string caption, int width, bool enabled, bool visible, bool isLeft, HorzAlignment imageAlignment, Image image)
        { Kind = kind; this.caption = caption ?? ""; Width = width; this.enabled = enabled; this.visible = visible; IsLeft = isLeft; ImageOptions.Image = image; }
        /// <summary>
        /// This stub drops imageLocation, shortcut, appearance and anchor, so Shortcut stays
        /// KeyShortcut.Empty and Appearance keeps its defaults; DevExpress stores them on the
        /// button.
        /// </summary>
        public EditorButton(ButtonPredefines kind, string caption, int width, bool enabled, bool visible, bool isLeft, ImageLocation imageLocation, Image image, KeyShortcut shortcut, SerializableAppearanceObject appearance, string toolTip, object tag, SuperToolTip superTip, ToolTipAnchor anchor)
            : this(kind, caption, width, enabled, visible, isLeft, HorzAlignment.Center, image) { ToolTip = toolTip; Tag = tag; SuperTip = superTip; }
        /// <summary>
        /// key and all four appearances are ignored here, because the chained constructor drops a1
        /// as well; DevExpress keeps an appearance for each button state.
        /// </summary>
        public EditorButton(object key, ButtonPredefines kind, string caption, int width, bool enabled, bool visible, bool isLeft, ImageLocation imageLocation, Image image, KeyShortcut shortcut, SerializableAppearanceObject a1, SerializableAppearanceObject a2, SerializableAppearanceObject a3, SerializableAppearanceObject a4, string toolTip, object tag, SuperToolTip superTip, ToolTipAnchor anchor)
            : this(kind, caption, width, enabled, visible, isLeft, imageLocation, image, shortcut, a1, toolTip, tag, superTip, anchor) { }
        /// <summary>
        /// As with the overload above, none of the appearances reach the button in this stub.
        /// </summary>
        public EditorButton(ButtonPredefines kind, string caption, int width, bool enabled, bool visible, bool isLeft, ImageLocation imageLocation, Image image, KeyShortcut shortcut, SerializableAppearanceObject a1, SerializableAppearanceObject a2, SerializableAppearanceObject a3, SerializableAppearanceObject a4, string toolTip, object tag, SuperToolTip superTip, ToolTipAnchor anchor)
            : this(kind, caption, width, enabled, visible, isLeft, imageLocation, image, shortcut, a1, toolTip, tag, superTip, anchor) { }
        public ButtonPredefines Kind { get; set; }
        public string Caption { get => caption; set { caption = value ?? ""; Changed(); } }
        public bool Enabled { get => enabled; set { enabled = value; Changed(); } }
        public bool Visible { get => visible; set { visible = value; Changed(); } }
        public bool IsLeft { get; set; }
        public int Width { get; set; } = -1;
        public string ToolTip { get; set; }
        public SuperToolTip SuperTip { get; set; }
        public object Tag { get; set; }
        public KeyShortcut Shortcut { get; set; } = KeyShortcut.Empty;
        public bool IsDefaultButton { get; set; }
        public EditorButtonImageOptions ImageOptions { get; } = new EditorButtonImageOptions();
        public Image Image { get => ImageOptions.Image; set => ImageOptions.Image = value; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public EditorButtonCollection Collection { get; internal set; }
        public int Index => Collection == null ? -1 : Collection.IndexOf(this);
        public event EventHandler Click;
        internal void RaiseClick() { Click?.Invoke(this, EventArgs.Empty); }
        internal event EventHandler ChangedInternal;
        void Changed() { ChangedInternal?.Invoke(this, EventArgs.Empty); }
        /// <summary>The text a plain button shows for the glyph kind.</summary>
        internal string GlyphText()
        {
            // Kinds are shown here as plain characters rather than DevExpress's skinned glyph
            // images; Glyph shows the caption, and kinds not listed below, such as Ellipsis, Redo
            // or Separator, show three dots.
            if (Kind == ButtonPredefines.Glyph) return caption;
            switch (Kind)
            {
                case ButtonPredefines.Combo: case ButtonPredefines.Down: case ButtonPredefines.DropDown: case ButtonPredefines.SpinDown: return "\u25BE";
                case ButtonPredefines.Up: case ButtonPredefines.SpinUp: return "\u25B4";
                case ButtonPredefines.Left: case ButtonPredefines.SpinLeft: return "\u25C2";
                case ButtonPredefines.Right: case ButtonPredefines.SpinRight: return "\u25B8";
                case ButtonPredefines.Close: case ButtonPredefines.Delete: case ButtonPredefines.Clear: return "\u00D7";
                case ButtonPredefines.Plus: return "+";
                case ButtonPredefines.Minus: return "-";
                case ButtonPredefines.OK: return "OK";
                case ButtonPredefines.Search: return "?";
                default: return "...";
            }
        }
    }
    public class EditorButtonImageOptions : XtraEditors.SimpleButtonImageOptions { }
    public class SerializableAppearanceObject : AppearanceObject { }

    public class KeyShortcut
    {
        public static readonly KeyShortcut Empty = new KeyShortcut(Keys.None);
        public KeyShortcut(Keys key) { Key = key; }
        public Keys Key { get; }
        public bool IsExist => Key != Keys.None;
    }

    public class EditorButtonCollection : List<EditorButton>
    {
        public event CollectionChangeEventHandler CollectionChanged;
        void Changed() { CollectionChanged?.Invoke(this, new CollectionChangeEventArgs(CollectionChangeAction.Refresh, null)); }
        /// <summary>Tells whether the buttons are still the default ones that a designer's first Add replaces.</summary>
        internal Func<bool> DefaultPending;
        bool defaults = true;
        void DropDefaults() { if (DefaultPending == null) return; if (defaults && DefaultPending()) base.Clear(); defaults = false; }
        public new EditorButton Add(EditorButton b) { DropDefaults(); b.Collection = this; base.Add(b); Changed(); return b; }
        public void AddRange(EditorButton[] bs) { DropDefaults(); foreach (var b in bs) { b.Collection = this; base.Add(b); } Changed(); }
        public new void Insert(int index, EditorButton b) { b.Collection = this; base.Insert(index, b); Changed(); }
        public new void Remove(EditorButton b) { base.Remove(b); Changed(); }
        public new void RemoveAt(int index) { base.RemoveAt(index); Changed(); }
        public new void Clear() { base.Clear(); Changed(); }
        public int VisibleCount { get { int n = 0; foreach (var b in this) if (b.Visible) n++; return n; } }
    }

    /// <summary>Items of a combo box editor.</summary>
    public class ComboBoxItemCollection : System.Collections.CollectionBase
    {
        int lockCount;
        public event CollectionChangeEventHandler CollectionChanged;
        public object this[int index] { get => List[index]; set => List[index] = value; }
        public int Add(object item) => List.Add(item);
        public void AddRange(object[] items) { BeginUpdate(); foreach (var i in items) List.Add(i); EndUpdate(); }
        public void AddRange(System.Collections.ICollection items) { BeginUpdate(); foreach (var i in items) List.Add(i); EndUpdate(); }
        public void Insert(int index, object item) => List.Insert(index, item);
        public void Remove(object item) => List.Remove(item);
        public int IndexOf(object item) => List.IndexOf(item);
        public bool Contains(object item) => List.Contains(item);
        public void BeginUpdate() { lockCount++; }
        public void EndUpdate() { if (--lockCount <= 0) { lockCount = 0; Changed(); } }
        public void CancelUpdate() { if (lockCount > 0) lockCount--; }
        protected override void OnClearComplete() => Changed();
        protected override void OnInsertComplete(int index, object value) => Changed();
        protected override void OnRemoveComplete(int index, object value) => Changed();
        protected override void OnSetComplete(int index, object oldValue, object newValue) => Changed();
        void Changed() { if (lockCount == 0) CollectionChanged?.Invoke(this, new CollectionChangeEventArgs(CollectionChangeAction.Refresh, null)); }
    }

    public class ImageComboBoxItem
    {
        public ImageComboBoxItem() { }
        public ImageComboBoxItem(object value) { Value = value; }
        public ImageComboBoxItem(string description, object value) { Description = description; Value = value; }
        public ImageComboBoxItem(string description, object value, int imageIndex) : this(description, value) { ImageIndex = imageIndex; }
        public ImageComboBoxItem(string description, int imageIndex) : this(description, (object)description, imageIndex) { }
        public string Description { get; set; }
        public object Value { get; set; }
        public int ImageIndex { get; set; } = -1;
        public override string ToString() => Description ?? Convert.ToString(Value);
    }
    public class ImageComboBoxItemCollection : ComboBoxItemCollection
    {
        public new ImageComboBoxItem this[int index] => (ImageComboBoxItem)base[index];
        public void Add(ImageComboBoxItem item) => base.Add(item);
        public ImageComboBoxItem GetItem(object value) { foreach (ImageComboBoxItem i in this) if (Equals(i.Value, value)) return i; return null; }
    }

    public class RadioGroupItem
    {
        public RadioGroupItem() { }
        public RadioGroupItem(object value, string description) { Value = value; Description = description; }
        public RadioGroupItem(object value, string description, bool enabled) : this(value, description) { Enabled = enabled; }
        public RadioGroupItem(object value, string description, bool enabled, object tag) : this(value, description, enabled) { Tag = tag; }
        public object Value { get; set; }
        public string Description { get; set; }
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public object Tag { get; set; }
        public override string ToString() => Description;
    }
    public class RadioGroupItemCollection : System.Collections.CollectionBase
    {
        int lockCount;
        public event CollectionChangeEventHandler CollectionChanged;
        public RadioGroupItem this[int index] { get => (RadioGroupItem)List[index]; set => List[index] = value; }
        public int Add(RadioGroupItem item) => List.Add(item);
        public void AddRange(RadioGroupItem[] items) { lockCount++; foreach (var i in items) List.Add(i); lockCount--; Changed(); }
        public void Insert(int index, RadioGroupItem item) => List.Insert(index, item);
        public void Remove(RadioGroupItem item) => List.Remove(item);
        public int IndexOf(RadioGroupItem item) => List.IndexOf(item);
        public int GetItemIndexByValue(object value) { for (int i = 0; i < Count; i++) if (Equals(this[i].Value, value)) return i; return -1; }
        public void BeginUpdate() { lockCount++; }
        public void EndUpdate() { if (--lockCount <= 0) { lockCount = 0; Changed(); } }
        protected override void OnClearComplete() => Changed();
        protected override void OnInsertComplete(int index, object value) => Changed();
        protected override void OnRemoveComplete(int index, object value) => Changed();
        protected override void OnSetComplete(int index, object oldValue, object newValue) => Changed();
        void Changed() { if (lockCount == 0) CollectionChanged?.Invoke(this, new CollectionChangeEventArgs(CollectionChangeAction.Refresh, null)); }
    }

    public class ListBoxItem
    {
        public ListBoxItem() { }
        public ListBoxItem(object value) { Value = value; }
        public object Value { get; set; }
        public object Tag { get; set; }
        public override string ToString() => Convert.ToString(Value);
    }

    public class CheckedListBoxItem : ListBoxItem
    {
        CheckState state;
        public CheckedListBoxItem() { }
        public CheckedListBoxItem(object value) : base(value) { }
        public CheckedListBoxItem(object value, bool isChecked) : base(value) { state = isChecked ? CheckState.Checked : CheckState.Unchecked; }
        public CheckedListBoxItem(object value, CheckState state) : base(value) { this.state = state; }
        public CheckedListBoxItem(object value, string description) : base(value) { Description = description; }
        public CheckedListBoxItem(object value, string description, CheckState state) : this(value, description) { this.state = state; }
        public CheckedListBoxItem(object value, string description, CheckState state, bool enabled) : this(value, description, state) { Enabled = enabled; }
        public CheckedListBoxItem(object value, bool isChecked, bool enabled) : this(value, isChecked) { Enabled = enabled; }
        public string Description { get; set; }
        public bool Enabled { get; set; } = true;
        public CheckState CheckState { get => state; set { if (state == value) return; state = value; StateChanged?.Invoke(this, EventArgs.Empty); } }
        public bool Checked { get => state == CheckState.Checked; set => CheckState = value ? CheckState.Checked : CheckState.Unchecked; }
        internal event EventHandler StateChanged;
        public override string ToString() => Description ?? Convert.ToString(Value);
    }

    public class CheckedListBoxItemCollection : System.Collections.CollectionBase
    {
        int lockCount;
        public event CollectionChangeEventHandler CollectionChanged;
        public event EventHandler ItemCheckStateChanged;
        public CheckedListBoxItem this[int index] { get => (CheckedListBoxItem)List[index]; set => List[index] = value; }
        public CheckedListBoxItem this[object value] { get { foreach (CheckedListBoxItem i in List) if (Equals(i.Value, value)) return i; return null; } }
        static CheckedListBoxItem Wrap(object o) => o as CheckedListBoxItem ?? new CheckedListBoxItem(o);
        public int Add(object item) => List.Add(Wrap(item));
        public int Add(object value, bool isChecked) => List.Add(new CheckedListBoxItem(value, isChecked));
        public int Add(object value, CheckState state, bool enabled) => List.Add(new CheckedListBoxItem(value, "" + value, state, enabled));
        public int Add(object value, string description) => List.Add(new CheckedListBoxItem(value, description));
        public int Add(object value, string description, CheckState state, bool enabled) => List.Add(new CheckedListBoxItem(value, description, state, enabled));
        public void AddRange(object[] items) { BeginUpdate(); foreach (var i in items) List.Add(Wrap(i)); EndUpdate(); }
        public void AddRange(CheckedListBoxItem[] items) { BeginUpdate(); foreach (var i in items) List.Add(i); EndUpdate(); }
        public void Insert(int index, object item) => List.Insert(index, Wrap(item));
        public void Remove(object item) { int i = IndexOf(item); if (i >= 0) List.RemoveAt(i); }
        public int IndexOf(object item) { for (int i = 0; i < Count; i++) if (ReferenceEquals(this[i], item) || Equals(this[i].Value, item)) return i; return -1; }
        public bool Contains(object item) => IndexOf(item) >= 0;
        public void BeginUpdate() { lockCount++; }
        public void EndUpdate() { if (--lockCount <= 0) { lockCount = 0; Changed(); } }
        public IList<CheckedListBoxItem> GetCheckedItems() { var l = new List<CheckedListBoxItem>(); foreach (CheckedListBoxItem i in List) if (i.Checked) l.Add(i); return l; }
        public List<object> GetCheckedValues() { var l = new List<object>(); foreach (CheckedListBoxItem i in List) if (i.Checked) l.Add(i.Value); return l; }
        protected override void OnInsertComplete(int index, object value) { ((CheckedListBoxItem)value).StateChanged += ItemChanged; Changed(); }
        protected override void OnSetComplete(int index, object oldValue, object newValue) { ((CheckedListBoxItem)newValue).StateChanged += ItemChanged; Changed(); }
        protected override void OnClearComplete() => Changed();
        protected override void OnRemoveComplete(int index, object value) { ((CheckedListBoxItem)value).StateChanged -= ItemChanged; Changed(); }
        void ItemChanged(object s, EventArgs e) { ItemCheckStateChanged?.Invoke(s, e); }
        void Changed() { if (lockCount == 0) CollectionChanged?.Invoke(this, new CollectionChangeEventArgs(CollectionChangeAction.Refresh, null)); }
    }

    // ------------------------------------------------------------ event arguments
    public class ButtonPressedEventArgs : EventArgs { public ButtonPressedEventArgs(EditorButton b) { Button = b; } public EditorButton Button { get; } }
    public delegate void ButtonPressedEventHandler(object sender, ButtonPressedEventArgs e);

    public class ChangingEventArgs : CancelEventArgs
    {
        public ChangingEventArgs(object oldValue, object newValue) { OldValue = oldValue; NewValue = newValue; }
        public ChangingEventArgs(object oldValue, object newValue, bool cancel) : this(oldValue, newValue) { Cancel = cancel; }
        public object OldValue { get; }
        public object NewValue { get; set; }
    }
    public delegate void ChangingEventHandler(object sender, ChangingEventArgs e);

    public class CloseUpEventArgs : EventArgs
    {
        public CloseUpEventArgs(object value) : this(value, true) { }
        public CloseUpEventArgs(object value, bool accept) : this(value, accept, PopupCloseMode.Normal) { }
        public CloseUpEventArgs(object value, bool accept, PopupCloseMode mode) { Value = value; AcceptValue = accept; CloseMode = mode; }
        public object Value { get; set; }
        public bool AcceptValue { get; set; }
        public PopupCloseMode CloseMode { get; }
    }
    public delegate void CloseUpEventHandler(object sender, CloseUpEventArgs e);

    public class ClosedEventArgs : EventArgs { public ClosedEventArgs(PopupCloseMode mode) { CloseMode = mode; } public PopupCloseMode CloseMode { get; } }
    public delegate void ClosedEventHandler(object sender, ClosedEventArgs e);

    public class CustomDisplayTextEventArgs : EventArgs
    {
        public CustomDisplayTextEventArgs(object value, string displayText) { Value = value; DisplayText = displayText; }
        public object Value { get; }
        public string DisplayText { get; set; }
    }
    public delegate void CustomDisplayTextEventHandler(object sender, CustomDisplayTextEventArgs e);

    public class ConvertEditValueEventArgs : EventArgs
    {
        public ConvertEditValueEventArgs(object value) { Value = value; }
        public object Value { get; set; }
        public bool Handled { get; set; }
    }
    public delegate void ConvertEditValueEventHandler(object sender, ConvertEditValueEventArgs e);

    public class QueryDisplayTextEventArgs : EventArgs
    {
        public QueryDisplayTextEventArgs(object editValue, string displayText) { EditValue = editValue; DisplayText = displayText; }
        public object EditValue { get; }
        public string DisplayText { get; set; }
    }
    public delegate void QueryDisplayTextEventHandler(object sender, QueryDisplayTextEventArgs e);

    public class QueryResultValueEventArgs : EventArgs { public object Value { get; set; } }
    public delegate void QueryResultValueEventHandler(object sender, QueryResultValueEventArgs e);

    public class GetNotInListValueEventArgs : EventArgs
    {
        public GetNotInListValueEventArgs(string fieldName, int recordIndex) { FieldName = fieldName; RecordIndex = recordIndex; }
        public string FieldName { get; }
        public int RecordIndex { get; }
        public object Value { get; set; }
    }
    public delegate void GetNotInListValueEventHandler(object sender, GetNotInListValueEventArgs e);

    public class ProcessNewValueEventArgs : EventArgs { public ProcessNewValueEventArgs(object v) { DisplayValue = v; } public object DisplayValue { get; set; } public bool Handled { get; set; } }
    public delegate void ProcessNewValueEventHandler(object sender, ProcessNewValueEventArgs e);

    public class ItemCheckEventArgs : EventArgs
    {
        public ItemCheckEventArgs(int index, CheckState state) { Index = index; State = state; }
        public int Index { get; }
        public CheckState State { get; }
    }
    public delegate void ItemCheckEventHandler(object sender, ItemCheckEventArgs e);

    public class ItemCheckingEventArgs : CancelEventArgs
    {
        public ItemCheckingEventArgs(int index, CheckState newValue, CheckState oldValue) { Index = index; NewValue = newValue; OldValue = oldValue; }
        public int Index { get; }
        public CheckState NewValue { get; set; }
        public CheckState OldValue { get; }
    }
    public delegate void ItemCheckingEventHandler(object sender, ItemCheckingEventArgs e);

    public class SpinEventArgs : System.ComponentModel.HandledEventArgs { public SpinEventArgs(bool isSpinUp) { IsSpinUp = isSpinUp; } public bool IsSpinUp { get; } }
    public delegate void SpinEventHandler(object sender, SpinEventArgs e);

    public class ListBoxItemEventArgs : EventArgs { public ListBoxItemEventArgs(int index) { Index = index; } public int Index { get; } }

    public enum AutoSlide { None, Forward, Backward }
    public class ImageSliderCurrentImageIndexChangedEventArgs : EventArgs
    {
        public ImageSliderCurrentImageIndexChangedEventArgs(int prev, int current) { PrevIndex = prev; CurrentIndex = current; }
        public int PrevIndex { get; }
        public int CurrentIndex { get; }
    }
    public delegate void ImageSliderCurrentImageIndexChangedEventHandler(object sender, ImageSliderCurrentImageIndexChangedEventArgs e);

    /// <summary>A picture strip that shows one image at a time; arrow buttons or a timer (AutoSlide) move it.</summary>
    public class ImageSlider : XtraEditors.BaseStyleControl
    {
        int current;
        readonly Timer timer = new Timer { Interval = 2000 };
        AutoSlide autoSlide;
        public ImageSlider()
        {
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint, true);
            timer.Tick += (s, e) => { if (autoSlide == AutoSlide.Forward) SlideNext(); else if (autoSlide == AutoSlide.Backward) SlidePrev(); };
        }
        public List<Image> Images { get; } = new List<Image>();
        public event ImageSliderCurrentImageIndexChangedEventHandler CurrentImageIndexChanged;
        public int CurrentImageIndex { get => current; set => SetCurrentImageIndex(value, false); }
        /// <summary>Shows the image at the index (kept in range) and raises CurrentImageIndexChanged when it changes.</summary>
        public void SetCurrentImageIndex(int index, bool animated)
        {
            // animated is ignored here and AnimationTime is not used, so the image switches at
            // once, whereas DevExpress's ImageSlider can animate the slide.
            int n = Math.Max(0, Math.Min(index, Images.Count - 1));
            if (n == current) { Invalidate(); return; }
            int prev = current; current = n; Invalidate();
            CurrentImageIndexChanged?.Invoke(this, new ImageSliderCurrentImageIndexChangedEventArgs(prev, n));
        }
        public Image CurrentImage => Images.Count == 0 ? null : Images[Math.Min(current, Images.Count - 1)];
        public Utils.Drawing.ImageLayoutMode LayoutMode { get; set; }
        public AutoSlide AutoSlide { get => autoSlide; set { autoSlide = value; timer.Enabled = value != AutoSlide.None && !DesignMode; } }
        public int AutoSlideInterval { get => timer.Interval; set => timer.Interval = Math.Max(1, value); }
        public int AnimationTime { get; set; }
        public bool AllowLooping { get; set; } = true;
        public DefaultBoolean ScrollButtonVisibility { get; set; }
        public void SlideNext() { if (Images.Count > 0 && (AllowLooping || current < Images.Count - 1)) CurrentImageIndex = (current + 1) % Images.Count; }
        public void SlidePrev() { if (Images.Count > 0 && (AllowLooping || current > 0)) CurrentImageIndex = (current + Images.Count - 1) % Images.Count; }
        bool ButtonsShown => Images.Count > 1 && ScrollButtonVisibility != DefaultBoolean.False;
        /// <summary>
        /// The scroll buttons here are plain arrow characters in 24-pixel strips at each edge, and
        /// a click inside a strip slides; DevExpress draws skinned navigation buttons instead.
        /// </summary>
        protected override void OnMouseClick(MouseEventArgs e) { base.OnMouseClick(e); if (!ButtonsShown) return; if (e.X < 24) SlidePrev(); else if (e.X > Width - 24) SlideNext(); }
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var img = CurrentImage;
            // Only Stretch is honoured in this stub; every other LayoutMode is drawn as a zoomed
            // fit, whereas DevExpress lays the image out according to each ImageLayoutMode value.
            if (img != null) e.Graphics.DrawImage(img, LayoutMode == Utils.Drawing.ImageLayoutMode.Stretch ? ClientRectangle : XtraEditors.PictureEdit.Fit(img.Size, ClientRectangle, PictureSizeMode.Zoom));
            if (ButtonsShown)
            {
                TextRenderer.DrawText(e.Graphics, "\u25C2", Font, new Rectangle(0, 0, 24, Height), ForeColor);
                TextRenderer.DrawText(e.Graphics, "\u25B8", Font, new Rectangle(Width - 24, 0, 24, Height), ForeColor);
            }
        }
        protected override void Dispose(bool disposing) { if (disposing) timer.Dispose(); base.Dispose(disposing); }
    }
}
