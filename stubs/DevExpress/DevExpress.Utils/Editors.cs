// Stand-in for DevExpress DevExpress.XtraEditors editors (BaseEdit, TextEdit, ButtonEdit, popup editors, check/radio/spin/memo/picture/progress), built on System.Windows.Forms.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors
{
    public enum ImageLocation { Default, MiddleCenter, MiddleLeft, MiddleRight, TopCenter, TopLeft, TopRight, BottomCenter, BottomLeft, BottomRight }
    public enum RadioGroupItemsLayout { Default, Columns, Flow }
    public enum RadioItemHorzAlignment { Default, Near, Center, Far }
    /// <summary>Where a radio item sits in its row: Default at the top, Center in the middle.</summary>
    public enum RadioItemVertAlignment { Default, Center }

    /// <summary>The base of every stand-in control: look-and-feel, tooltips, BeginInit/EndInit.</summary>
    public class BaseControl : Control, ISupportInitialize
    {
        string toolTip; SuperToolTip superTip; ToolTipController controller;
        public BaseControl() { LookAndFeel = new UserLookAndFeel(this); SetStyle(ControlStyles.SupportsTransparentBackColor, true); }
        [Browsable(false)] public UserLookAndFeel LookAndFeel { get; }
        public string ToolTip { get => toolTip; set { toolTip = value; TipController.SetToolTip(this, value); } }
        /// <summary>
        /// The ToolTip setter hands only the tooltip text to the controller. ToolTipTitle,
        /// ToolTipIconType and AllowHtmlTextInToolTip are not passed on. In DevExpress, the title
        /// and icon appear in the control's tooltip.
        /// </summary>
        public string ToolTipTitle { get; set; }
        public ToolTipIconType ToolTipIconType { get; set; }
        public DefaultBoolean AllowHtmlTextInToolTip { get; set; }
        public SuperToolTip SuperTip { get => superTip; set { superTip = value; TipController.SetSuperTip(this, value); } }
        public ToolTipController ToolTipController { get => controller; set { controller = value; if (toolTip != null) TipController.SetToolTip(this, toolTip); } }
        internal ToolTipController TipController => controller ?? ToolTipController.DefaultController;
        public bool IsLoading { get; private set; }
        bool showTips = true;
        /// <summary>Whether the control shows its ToolTip/SuperTip.</summary>
        public bool ShowToolTips { get => showTips; set { showTips = value; TipController.SetToolTip(this, value ? toolTip : null); } }
        public virtual void BeginInit() { IsLoading = true; }
        public virtual void EndInit() { IsLoading = false; OnEndInit(); }
        protected virtual void OnEndInit() { PerformLayout(); Invalidate(); }
        public virtual Size CalcBestSize() => GetPreferredSize(Size.Empty);
        /// <summary>
        /// Each call builds a new plain BaseControlViewInfo from the current bounds, even for
        /// editors. DevExpress returns the control's own calculated view info, of the editor's
        /// view-info type, so a cast such as to ButtonEditViewInfo gets null here.
        /// </summary>
        public ViewInfo.BaseControlViewInfo GetViewInfo() => new ViewInfo.BaseControlViewInfo(this);
        internal virtual Rectangle ContentRect => Rectangle.Inflate(ClientRectangle, -2, -2);
        /// <summary>True while a designer hosts the control.</summary>
        public bool IsDesignMode => DesignMode || LicenseManager.UsageMode == LicenseUsageMode.Designtime;
        /// <summary>Fills the background with a color; a (partly) transparent color shows the parent's color beneath.</summary>
        internal void FillBack(Graphics g, Color c)
        {
            if (c.IsEmpty || c.A < 255)
            {
                Color under = SystemColors.Control;
                for (var p = Parent; p != null; p = p.Parent) if (p.BackColor.A == 255) { under = p.BackColor; break; }
                g.Clear(under);
                if (!c.IsEmpty && c.A > 0) using (var b = new SolidBrush(c)) g.FillRectangle(b, ClientRectangle);
            }
            else g.Clear(c);
        }
        /// <summary>Draws the border of the given style around the client area.</summary>
        internal void DrawBorder(Graphics g, BorderStyles style, Color color)
        {
            if (style == BorderStyles.NoBorder) return;
            var r = ClientRectangle; r.Width--; r.Height--;
            using (var p = new Pen(color.IsEmpty ? SystemColors.ControlDark : color)) g.DrawRectangle(p, r);
        }
    }

    /// <summary>A control with an Appearance object.</summary>
    public class BaseStyleControl : BaseControl
    {
        BorderStyles border;
        public BaseStyleControl()
        {
            Appearance.Changed += (s, e) => { Appearance.ApplyTo(this); Invalidate(); };
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint, true);
        }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public virtual BorderStyles BorderStyle { get => border; set { border = value; PerformLayout(); Invalidate(); } }
        protected Color TextColor => Enabled ? (Appearance.Options.UseForeColor ? Appearance.ForeColor : ForeColor) : SystemColors.GrayText;
        protected Font TextFont => Appearance.Options.UseFont ? Appearance.Font : Font;
    }

    /// <summary>The base editor: an EditValue with changing/changed events and a Properties object of settings.</summary>
    public class BaseEdit : BaseControl
    {
        readonly RepositoryItem properties;
        object editValue;
        internal int updating;
        bool modified;
        public BaseEdit()
        {
            properties = CreateRepositoryItem();
            properties.SetOwner(this);
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint, true);
            BackColor = SystemColors.Window;
        }
        RepositoryItem CreateRepositoryItem()
        {
            var info = Registrator.EditorRegistrationInfo.Default.Editors[EditorTypeName];
            return info != null ? (RepositoryItem)Activator.CreateInstance(info.PropertiesType) : new RepositoryItem();
        }
        public virtual string EditorTypeName => "BaseEdit";
        /// <summary>An editor's font is its appearance font (the default font while none is set), never the parent's.</summary>
        public override Font Font { get => properties.Appearance.Font; set { if (!Equals(properties.Appearance.Font, value)) properties.Appearance.Font = value; base.Font = value; } }
        public bool AutoSizeInLayoutControl { get; set; }
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public RepositoryItem Properties => properties;
        public event EventHandler EditValueChanged;
        public event ChangingEventHandler EditValueChanging;
        public event CustomDisplayTextEventHandler CustomDisplayText { add => properties.CustomDisplayText += value; remove => properties.CustomDisplayText -= value; }
        public event EventHandler Modified;
        public bool IsModified { get => modified; set => modified = value; }
        public virtual bool ReadOnly => properties.ReadOnly;
        public virtual bool EditorContainsFocus => ContainsFocus;
        public object OldEditValue { get; private set; }

        [Bindable(true)]
        public virtual object EditValue
        {
            get => editValue;
            set
            {
                if (Equals(value, editValue)) { UpdateDisplay(); return; }
                var args = new ChangingEventArgs(editValue, value);
                properties.RaiseEditValueChanging(this, args);
                EditValueChanging?.Invoke(this, args);
                if (args.Cancel) { UpdateDisplay(); return; }
                OldEditValue = editValue;
                editValue = args.NewValue;
                OnEditValueChanged();
            }
        }
        /// <summary>Sets the value from user input: raises Modified too.</summary>
        protected void SetEditValueByUser(object value)
        {
            bool changed = !Equals(value, editValue);
            EditValue = value;
            if (changed && Equals(value, editValue)) { modified = true; Modified?.Invoke(this, EventArgs.Empty); }
        }
        Timer bufferTimer;
        protected virtual void OnEditValueChanged()
        {
            UpdateDisplay();
            if (properties.EditValueChangedFiringMode == EditValueChangedFiringMode.Buffered && properties.EditValueChangedDelay > 0 && ContainsFocus)
            {
                // Buffered: the events come once the value has rested for EditValueChangedDelay milliseconds.
                if (bufferTimer == null) { bufferTimer = new Timer(); bufferTimer.Tick += (s, e) => { bufferTimer.Stop(); RaiseEditValueChanged(); }; }
                bufferTimer.Stop(); bufferTimer.Interval = properties.EditValueChangedDelay; bufferTimer.Start();
                return;
            }
            RaiseEditValueChanged();
        }
        void RaiseEditValueChanged() { properties.RaiseEditValueChanged(this); EditValueChanged?.Invoke(this, EventArgs.Empty); }
        protected override void OnLeave(EventArgs e) { if (bufferTimer != null && bufferTimer.Enabled) { bufferTimer.Stop(); RaiseEditValueChanged(); } base.OnLeave(e); }
        /// <summary>Shows the current value (the editors override this).</summary>
        protected virtual void UpdateDisplay() { Invalidate(); }
        public virtual string DisplayText => properties.GetDisplayText(editValue);
        public override string Text { get => DisplayText; set => EditValue = value; }
        protected internal virtual void OnPropertiesChanged()
        {
            Appearance_Apply();
            UpdateDisplay();
            PerformLayout();
            Invalidate();
        }
        void Appearance_Apply()
        {
            var a = properties.Appearance;
            if (a.Options.UseBackColor && !a.BackColor.IsEmpty) BackColor = a.BackColor;
            if (a.Options.UseForeColor && !a.ForeColor.IsEmpty) ForeColor = a.ForeColor;
            if (a.Options.UseFont && a.Options.UseFont) Font = a.Font;
        }
        public virtual bool DoValidate() { var e = new CancelEventArgs(); OnValidating(e); if (!e.Cancel) OnValidated(EventArgs.Empty); return !e.Cancel; }
        public virtual void SelectAll() { }
        public virtual void Reset() { EditValue = null; }
        /// <summary>
        /// Setting ErrorText here only stores the text. In DevExpress, a non-empty ErrorText shows
        /// an error icon with that text beside the editor.
        /// </summary>
        public string ErrorText { get; set; }
        public void SendKey(Keys key) { OnKeyDown(new KeyEventArgs(key)); }
        protected override void OnClick(EventArgs e) { base.OnClick(e); properties.RaiseClick(this, e); }
        protected override void OnDoubleClick(EventArgs e) { base.OnDoubleClick(e); properties.RaiseDoubleClick(this, e); }
        protected override void OnKeyDown(KeyEventArgs e) { base.OnKeyDown(e); if (!e.Handled) properties.RaiseKeyDown(this, e); }
        protected override void OnPaint(PaintEventArgs e) { base.OnPaint(e); DrawBorder(e.Graphics, properties.BorderStyle, properties.Appearance.BorderColor); }
        protected override void OnEnabledChanged(EventArgs e) { base.OnEnabledChanged(e); Invalidate(); }
        protected override Size DefaultSize => new Size(100, 20);
    }

    /// <summary>A single-line text editor over a borderless TextBox.</summary>
    public class TextEdit : BaseEdit
    {
        protected readonly TextBox box;
        bool showingPrompt;
        public TextEdit()
        {
            box = CreateTextBox();
            box.BorderStyle = System.Windows.Forms.BorderStyle.None;
            box.TextChanged += (s, e) => { if (updating == 0 && !showingPrompt) OnTextBoxChanged(); };
            box.KeyDown += (s, e) => OnKeyDown(e);
            box.KeyPress += (s, e) => OnKeyPress(e);
            box.KeyUp += (s, e) => OnKeyUp(e);
            box.MouseDown += (s, e) => OnMouseDown(e);
            box.MouseUp += (s, e) => OnMouseUp(e);
            box.MouseMove += (s, e) => OnMouseMove(e);
            box.Click += (s, e) => OnClick(e);
            box.DoubleClick += (s, e) => OnDoubleClick(e);
            box.GotFocus += (s, e) => { HidePrompt(); OnGotFocus(e); };
            box.LostFocus += (s, e) => { OnLostFocus(e); ShowPrompt(); };
            Controls.Add(box);
            SetStyle(ControlStyles.Selectable, false);
            UpdateDisplay();
        }
        protected virtual TextBox CreateTextBox() => new TextBox();
        public override string EditorTypeName => "TextEdit";
        public new RepositoryItemTextEdit Properties => (RepositoryItemTextEdit)base.Properties;
        public TextBox MaskBox => box;
        public string SelectedText { get => box.SelectedText; set => box.SelectedText = value; }
        public int SelectionStart { get => box.SelectionStart; set => box.SelectionStart = value; }
        public int SelectionLength { get => box.SelectionLength; set => box.SelectionLength = value; }
        public override void SelectAll() => box.SelectAll();
        public void Select(int start, int length) => box.Select(start, length);
        public void DeselectAll() => box.DeselectAll();
        public void Copy() => box.Copy();
        public void Paste() => box.Paste();
        public void Cut() => box.Cut();
        public void Undo() => box.Undo();
        public bool CanUndo => box.CanUndo;
        public void ScrollToCaret() => box.ScrollToCaret();
        public new bool Focus() => box.Focus();
        public new bool Focused => box.Focused;
        public new bool TabStop { get => box.TabStop; set => box.TabStop = value; }
        protected override void Select(bool directed, bool forward) { box.Select(); }
        public override bool EditorContainsFocus => box.Focused;
        internal bool TextReadOnly => Properties.ReadOnly || TextEditorStyle == TextEditStyles.DisableTextEditor;
        internal virtual TextEditStyles TextEditorStyle => TextEditStyles.Standard;

        /// <summary>The text the user typed becomes the value.</summary>
        string lastValidText = "";
        protected virtual void OnTextBoxChanged()
        {
            string t = box.Text;
            if (!Properties.Mask.IsPartialMatch(t))
            {
                // Input the mask cannot accept is taken back.
                updating++; int sel = Math.Max(0, box.SelectionStart - 1); box.Text = lastValidText; box.SelectionStart = Math.Min(sel, box.Text.Length); updating--;
                return;
            }
            lastValidText = t;
            if (Properties.Mask.MaskType != Mask.MaskType.None && !Properties.Mask.IsMatch(t)) return;
            SetEditValueByUser(Properties.RaiseParse(t));
            OnTextChanged(EventArgs.Empty);
        }
        public override string Text
        {
            get => showingPrompt ? "" : box.Text;
            // Text set by code raises TextChanged too, as typing does.
            set { string old = Text; SetEditValueByUser(value); if (Text != old) OnTextChanged(EventArgs.Empty); }
        }
        protected override void UpdateDisplay()
        {
            if (box == null) return;
            updating++;
            try
            {
                string t = box.Focused ? Properties.GetDisplayText(Properties.EditFormat, EditValue) : DisplayText;
                if (box.Text != t) { int sel = box.SelectionStart; box.Text = t; box.SelectionStart = Math.Min(sel, t.Length); }
                lastValidText = t;
                showingPrompt = false;
                box.ForeColor = ForeColor;
                ShowPrompt();
            }
            finally { updating--; }
        }
        void ShowPrompt()
        {
            if (box.Focused || box.Text.Length > 0 || string.IsNullOrEmpty(Properties.NullValuePrompt)) return;
            updating++; showingPrompt = true; box.ForeColor = SystemColors.GrayText; box.Text = Properties.NullValuePrompt; updating--;
        }
        void HidePrompt()
        {
            if (!showingPrompt) return;
            updating++; showingPrompt = false; box.Text = ""; box.ForeColor = ForeColor; updating--;
        }
        protected override void OnForeColorChanged(EventArgs e) { base.OnForeColorChanged(e); if (box != null && !showingPrompt) box.ForeColor = ForeColor; }
        protected override void OnBackColorChanged(EventArgs e) { base.OnBackColorChanged(e); if (box != null) box.BackColor = BackColor; }
        protected override void OnFontChanged(EventArgs e) { base.OnFontChanged(e); if (box == null) return; box.Font = Font; if (Properties.AutoHeight) Height = PreferredHeight; }
        protected internal override void OnPropertiesChanged()
        {
            var p = Properties;
            if (box == null || p == null) return;
            box.ReadOnly = TextReadOnly;
            box.Visible = TextEditorStyle != TextEditStyles.HideTextEditor;
            box.UseSystemPasswordChar = p.UseSystemPasswordChar;
            box.PasswordChar = p.PasswordChar;
            box.MaxLength = p.MaxLength > 0 ? p.MaxLength : 32767;
            box.CharacterCasing = p.CharacterCasing;
            box.HideSelection = p.HideSelection;
            base.OnPropertiesChanged();
            if (p.AutoHeight && !(this is MemoEdit)) Height = PreferredHeight;
        }
        internal int PreferredHeight => box.PreferredHeight + (Properties.BorderStyle == BorderStyles.NoBorder ? 2 : 6);
        protected override void SetBoundsCore(int x, int y, int width, int height, BoundsSpecified specified)
        {
            if (box != null && Properties != null && Properties.AutoHeight && !(this is MemoEdit) && !Properties.IsLoading) height = PreferredHeight;
            base.SetBoundsCore(x, y, width, height, specified);
        }
        /// <summary>The client area left for the text after borders and buttons.</summary>
        internal virtual Rectangle TextArea => Rectangle.Inflate(ClientRectangle, Properties.BorderStyle == BorderStyles.NoBorder ? 0 : -3, Properties.BorderStyle == BorderStyles.NoBorder ? 0 : -2);
        internal override Rectangle ContentRect => TextArea;
        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            if (box == null) return;
            var r = TextArea;
            if (this is MemoEdit) box.Bounds = r;
            else box.SetBounds(r.X, r.Y + Math.Max(0, (r.Height - box.PreferredHeight) / 2), Math.Max(0, r.Width), Math.Min(r.Height, box.PreferredHeight));
        }
        protected override void OnPaint(PaintEventArgs e)
        {
            FillBack(e.Graphics, Enabled ? BackColor : SystemColors.Control);
            base.OnPaint(e);
            if (TextEditorStyle == TextEditStyles.HideTextEditor) return;
        }
        protected override void OnEnabledChanged(EventArgs e) { base.OnEnabledChanged(e); if (box != null) box.BackColor = Enabled ? BackColor : SystemColors.Control; }
        protected override void OnMouseWheel(MouseEventArgs e) { base.OnMouseWheel(e); }
    }

    /// <summary>A text editor with buttons (Properties.Buttons) painted at its right or left edge.</summary>
    public class ButtonEdit : TextEdit
    {
        EditorButton pressed;
        public ButtonEdit() { }
        public override string EditorTypeName => "ButtonEdit";
        public new RepositoryItemButtonEdit Properties => (RepositoryItemButtonEdit)base.Properties;
        public event ButtonPressedEventHandler ButtonClick { add => Properties.ButtonClick += value; remove => Properties.ButtonClick -= value; }
        public event ButtonPressedEventHandler ButtonPressed { add => Properties.ButtonPressed += value; remove => Properties.ButtonPressed -= value; }
        internal override TextEditStyles TextEditorStyle => Properties.TextEditStyle;
        const int ButtonWidth = 18;
        /// <summary>The bounds of each visible button.</summary>
        internal List<KeyValuePair<EditorButton, Rectangle>> ButtonBounds()
        {
            var list = new List<KeyValuePair<EditorButton, Rectangle>>();
            var inner = Rectangle.Inflate(ClientRectangle, Properties.BorderStyle == BorderStyles.NoBorder ? 0 : -1, Properties.BorderStyle == BorderStyles.NoBorder ? 0 : -1);
            int right = inner.Right, left = inner.Left;
            foreach (var b in Properties.Buttons)
            {
                if (!b.Visible) continue;
                int w = b.Width > 0 ? b.Width : b.Kind == ButtonPredefines.Glyph && b.Caption.Length > 0 ? TextRenderer.MeasureText(b.Caption, Font).Width + 8 : ButtonWidth;
                if (TextEditorStyle == TextEditStyles.HideTextEditor && Properties.Buttons.VisibleCount == 1 && !(this is ColorEdit)) w = inner.Width;
                Rectangle r;
                if (b.IsLeft) { r = new Rectangle(left, inner.Top, w, inner.Height); left += w; }
                else { right -= w; r = new Rectangle(right, inner.Top, w, inner.Height); }
                list.Add(new KeyValuePair<EditorButton, Rectangle>(b, r));
            }
            return list;
        }
        internal override Rectangle TextArea
        {
            get
            {
                var r = base.TextArea;
                foreach (var kv in ButtonBounds())
                {
                    if (kv.Value.Left >= r.Right - 1 || kv.Value.Right <= r.Left + 1) { }
                    if (kv.Key.IsLeft) { int nl = Math.Max(r.Left, kv.Value.Right + 2); r.Width -= nl - r.Left; r.X = nl; }
                    else r.Width = Math.Max(0, Math.Min(r.Right, kv.Value.Left - 1) - r.Left);
                }
                return r;
            }
        }
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            foreach (var kv in ButtonBounds())
            {
                var b = kv.Key; var r = kv.Value;
                var state = !Enabled || !b.Enabled ? System.Windows.Forms.VisualStyles.PushButtonState.Disabled
                    : b == pressed ? System.Windows.Forms.VisualStyles.PushButtonState.Pressed : System.Windows.Forms.VisualStyles.PushButtonState.Normal;
                var img = b.ImageOptions.GetImage();
                if (img != null) ButtonRenderer.DrawButton(e.Graphics, r, img, new Rectangle(r.X + (r.Width - img.Width) / 2, r.Y + (r.Height - img.Height) / 2, img.Width, img.Height), false, state);
                else ButtonRenderer.DrawButton(e.Graphics, r, b.GlyphText(), Font, false, state);
            }
        }
        internal EditorButton ButtonAt(Point p) { foreach (var kv in ButtonBounds()) if (kv.Value.Contains(p)) return kv.Key; return null; }
        EditorButton hovered;
        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            var b = ButtonAt(e.Location);
            if (b == hovered) return;
            hovered = b;
            // A button's own tooltip shows while the mouse is over it; elsewhere the editor's tooltip.
            TipController.SetToolTip(this, b != null && (!string.IsNullOrEmpty(b.ToolTip) || b.SuperTip != null) ? (b.ToolTip ?? b.SuperTip.ToString()) : ToolTip);
        }
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (e.Button != MouseButtons.Left || !Enabled) return;
            var b = ButtonAt(e.Location);
            if (b == null || !b.Enabled) return;
            pressed = b; Invalidate();
            if (TextEditorStyle != TextEditStyles.HideTextEditor) box.Focus();
            Properties.RaiseButtonPressed(this, b);
            OnButtonPressed(b);
        }
        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            var b = pressed; pressed = null; Invalidate();
            if (b != null && ButtonAt(e.Location) == b) PerformClick(b);
        }
        /// <summary>Raises ButtonClick for the button, as a click on it does.</summary>
        public void PerformClick(EditorButton b)
        {
            if (b == null || !b.Enabled) return;
            b.RaiseClick();
            Properties.RaiseButtonClick(this, b);
            OnClickButton(b);
        }
        protected virtual void OnButtonPressed(EditorButton b) { }
        protected virtual void OnClickButton(EditorButton b) { }
        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled) return;
            foreach (var b in Properties.Buttons)
                if (b.Shortcut.IsExist && b.Shortcut.Key == e.KeyData) { PerformClick(b); e.Handled = true; return; }
        }
    }

    /// <summary>An editor with a drop-down window; its first button (or a click on a read-only text) opens it.</summary>
    public class PopupBaseEdit : ButtonEdit, Utils.Win.IPopupControl
    {
        Popup.PopupBaseForm popupForm;
        DateTime closedAt;
        public PopupBaseEdit() { box.MouseDown += (s, e) => { if (TextReadOnly && !Properties.ReadOnly && e.Button == MouseButtons.Left) TogglePopup(); }; }
        public override string EditorTypeName => "PopupBaseEdit";
        public new RepositoryItemPopupBase Properties => (RepositoryItemPopupBase)base.Properties;
        public event CancelEventHandler QueryPopUp { add => Properties.QueryPopUp += value; remove => Properties.QueryPopUp -= value; }
        public event EventHandler Popup { add => Properties.Popup += value; remove => Properties.Popup -= value; }
        public event CancelEventHandler QueryCloseUp { add => Properties.QueryCloseUp += value; remove => Properties.QueryCloseUp -= value; }
        public event CloseUpEventHandler CloseUp { add => Properties.CloseUp += value; remove => Properties.CloseUp -= value; }
        public event ClosedEventHandler Closed { add => Properties.Closed += value; remove => Properties.Closed -= value; }
        public bool IsPopupOpen => popupForm != null && popupForm.Visible;
        public Popup.PopupBaseForm PopupForm => popupForm;
        protected virtual Popup.PopupBaseForm CreatePopupForm() => null;
        protected override void OnButtonPressed(EditorButton b)
        {
            if (b.Index == 0 && (b.Kind == ButtonPredefines.Combo || b.Kind == ButtonPredefines.DropDown || b.Kind == ButtonPredefines.Down || this is PopupContainerEdit)) TogglePopup();
        }
        void TogglePopup()
        {
            if (IsPopupOpen) ClosePopup();
            else if ((DateTime.Now - closedAt).TotalMilliseconds > 250) ShowPopup();
        }
        /// <summary>Opens the drop-down window below the editor.</summary>
        public virtual void ShowPopup()
        {
            if (IsPopupOpen || (Properties.ReadOnly && Properties.AllowDropDownWhenReadOnly != DefaultBoolean.True) || !Enabled) return;
            var q = new CancelEventArgs();
            Properties.RaiseQueryPopUp(this, q);
            if (q.Cancel) return;
            DoShowPopup();
        }
        protected virtual void DoShowPopup()
        {
            popupForm?.Dispose();
            popupForm = CreatePopupForm();
            if (popupForm == null) return;
            popupForm.PrepareContent();
            var size = CalcPopupFormSize();
            popupForm.Bounds = CalcPopupFormBounds(size);
            popupForm.ShowPopupForm();
            Properties.RaisePopup(this);
        }
        /// <summary>The popup window (made on first request).</summary>
        public Popup.PopupBaseForm GetPopupEditForm() => popupForm ?? (popupForm = CreatePopupForm());
        Form Utils.Win.IPopupControl.PopupWindow => popupForm;
        /// <summary>The size the popup wants (its content, or Properties.PopupFormSize, at least PopupFormMinSize).</summary>
        protected virtual Size CalcPopupFormSize() => popupForm == null ? Size.Empty : popupForm.CalcFormSize(popupForm.ContentSize);
        /// <summary>Where the popup goes: below the editor, or above it when the screen has no room below.</summary>
        protected virtual Rectangle CalcPopupFormBounds(Size size)
        {
            var pt = PointToScreen(new Point(0, Height));
            var wa = Screen.FromControl(this).WorkingArea;
            if (pt.Y + size.Height > wa.Bottom) pt.Y = PointToScreen(Point.Empty).Y - size.Height;
            if (pt.X + size.Width > wa.Right) pt.X = Math.Max(wa.Left, wa.Right - size.Width);
            return new Rectangle(pt, size);
        }
        /// <summary>Closes the drop-down window, accepting its value.</summary>
        public virtual void ClosePopup() => ClosePopup(PopupCloseMode.Normal);
        public virtual void CancelPopup() => ClosePopup(PopupCloseMode.Cancel);
        internal void ClosePopup(PopupCloseMode mode, bool accept) { if (accept) ClosePopup(); else ClosePopup(PopupCloseMode.Cancel); }
        protected virtual void ClosePopup(PopupCloseMode closeMode) => DoClosePopup(closeMode);
        /// <summary>Hides the popup; any mode but Cancel takes the popup's value.</summary>
        protected virtual void DoClosePopup(PopupCloseMode closeMode)
        {
            if (popupForm == null || popupForm.ClosingNow || !popupForm.Visible) return;
            bool accept = closeMode != PopupCloseMode.Cancel;
            var q = new CancelEventArgs();
            Properties.RaiseQueryCloseUp(this, q);
            if (q.Cancel && closeMode != PopupCloseMode.Immediate) return;
            var f = popupForm;
            f.ClosingNow = true;
            var args = new CloseUpEventArgs(f.ResultValue, accept, closeMode);
            Properties.RaiseCloseUp(this, args);
            f.Hide();
            closedAt = DateTime.Now;
            if (args.AcceptValue) { SetEditValueByUser(args.Value); AcceptPopupValue(args.Value); }
            Properties.RaiseClosed(this, new ClosedEventArgs(closeMode));
            f.ClosingNow = false;
            UpdateDisplay();
            if (TextEditorStyle != TextEditStyles.HideTextEditor && !IsDisposed) box.Focus();
        }
        protected virtual void AcceptPopupValue(object value) { }
        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled) return;
            if (e.KeyCode == Keys.F4 || (e.Alt && e.KeyCode == Keys.Down)) { if (IsPopupOpen) ClosePopup(); else ShowPopup(); e.Handled = true; }
        }
        protected override void Dispose(bool disposing) { if (disposing) popupForm?.Dispose(); base.Dispose(disposing); }
    }

    /// <summary>A combo box: the popup lists Properties.Items; the value is the chosen item or the typed text.</summary>
    public class ComboBoxEdit : PopupBaseEdit
    {
        int selectedIndex = -1;
        public ComboBoxEdit() { }
        public override string EditorTypeName => "ComboBoxEdit";
        public new RepositoryItemComboBox Properties => (RepositoryItemComboBox)base.Properties;
        public event EventHandler SelectedIndexChanged { add => Properties.SelectedIndexChanged += value; remove => Properties.SelectedIndexChanged -= value; }
        public event EventHandler SelectedValueChanged { add => Properties.SelectedValueChanged += value; remove => Properties.SelectedValueChanged -= value; }
        public event ListBoxDrawItemEventHandler DrawItem { add => Properties.DrawItem += value; remove => Properties.DrawItem -= value; }
        public int SelectedIndex
        {
            get => selectedIndex;
            set { if (value < -1 || value >= Properties.Items.Count) value = -1; EditValue = value < 0 ? null : Properties.Items[value]; }
        }
        public object SelectedItem { get => selectedIndex < 0 ? null : Properties.Items[selectedIndex]; set => EditValue = value; }
        protected override void OnEditValueChanged()
        {
            int idx = Properties.Items.IndexOf(EditValue);
            if (idx < 0 && EditValue is string s) for (int i = 0; i < Properties.Items.Count; i++) if (Properties.GetItemDisplayText(Properties.Items[i]) == s && !(Properties.Items[i] is string)) { idx = i; break; }
            bool changed = idx != selectedIndex;
            selectedIndex = idx;
            base.OnEditValueChanged();
            if (changed) Properties.RaiseSelectedIndexChanged(this);
        }
        protected internal override void OnPropertiesChanged()
        {
            if (Properties == null) return;
            int idx = Properties.Items.IndexOf(EditValue);
            if (idx != selectedIndex) { selectedIndex = idx; }
            base.OnPropertiesChanged();
        }
        public override string DisplayText => EditValue != null && Properties.Items.Contains(EditValue) ? Properties.GetItemDisplayText(EditValue) : base.DisplayText;
        bool deleting;
        protected override void OnTextBoxChanged()
        {
            string t = box.Text;
            for (int i = 0; i < Properties.Items.Count; i++)
                if (Properties.GetItemDisplayText(Properties.Items[i]) == t) { SetEditValueByUser(Properties.Items[i]); OnTextChanged(EventArgs.Empty); return; }
            if (Properties.AutoComplete && !deleting && t.Length > 0 && box.SelectionStart == t.Length)
                for (int i = 0; i < Properties.Items.Count; i++)
                {
                    // Typing the start of an item completes it; the added part stays selected.
                    string s = Properties.GetItemDisplayText(Properties.Items[i]);
                    if (s.Length > t.Length && s.StartsWith(t, Properties.CaseSensitiveSearch ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase))
                    {
                        SetEditValueByUser(Properties.Items[i]);
                        box.Select(t.Length, s.Length - t.Length);
                        OnTextChanged(EventArgs.Empty);
                        return;
                    }
                }
            base.OnTextBoxChanged();
        }
        protected override Popup.PopupBaseForm CreatePopupForm() => new Popup.PopupListBoxForm(this);
        protected override void OnKeyDown(KeyEventArgs e)
        {
            deleting = e.KeyCode == Keys.Back || e.KeyCode == Keys.Delete;
            base.OnKeyDown(e);
            if (e.Handled || IsPopupOpen || Properties.ReadOnly || Properties.Items.Count == 0) return;
            if (e.KeyCode == Keys.Down) { SetEditValueByUser(Properties.Items[Math.Min(selectedIndex + 1, Properties.Items.Count - 1)]); e.Handled = true; }
            else if (e.KeyCode == Keys.Up) { SetEditValueByUser(Properties.Items[Math.Max(selectedIndex - 1, 0)]); e.Handled = true; }
        }
        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            if (e.Handled || !TextReadOnly || Properties.ReadOnly || char.IsControl(e.KeyChar)) return;
            // With the text locked, typing picks the next item that starts with the key.
            int n = Properties.Items.Count;
            for (int k = 1; k <= n; k++)
            {
                int i = (selectedIndex + k + n) % n;
                string t = Properties.GetItemDisplayText(Properties.Items[i]);
                if (t.Length > 0 && char.ToUpperInvariant(t[0]) == char.ToUpperInvariant(e.KeyChar)) { SetEditValueByUser(Properties.Items[i]); e.Handled = true; return; }
            }
        }
        protected override void OnDoubleClick(EventArgs e)
        {
            base.OnDoubleClick(e);
            if (TextReadOnly && Properties.CycleOnDblClick && Properties.Items.Count > 0 && !IsPopupOpen && !Properties.ReadOnly)
                SetEditValueByUser(Properties.Items[(selectedIndex + 1) % Properties.Items.Count]);
        }
    }

    public class ImageComboBoxEdit : ComboBoxEdit
    {
        public override string EditorTypeName => "ImageComboBoxEdit";
        public new RepositoryItemImageComboBox Properties => (RepositoryItemImageComboBox)base.Properties;
        public override object EditValue
        {
            get { var v = base.EditValue; return v is ImageComboBoxItem i ? i.Value : v; }
            set { var i = Properties.Items.GetItem(value); base.EditValue = (object)i ?? value; }
        }
    }

    /// <summary>A lookup editor: the popup lists the rows of Properties.DataSource; the value is the row's ValueMember.</summary>
    public class LookUpEdit : PopupBaseEdit
    {
        public override string EditorTypeName => "LookUpEdit";
        public new RepositoryItemLookUpEdit Properties => (RepositoryItemLookUpEdit)base.Properties;
        public object GetSelectedDataRow() => Properties.GetDataSourceRowByKeyValue(EditValue);
        public object GetColumnValue(string fieldName) { var r = GetSelectedDataRow(); if (r == null || string.IsNullOrEmpty(fieldName)) return null; var p = TypeDescriptor.GetProperties(r)[fieldName]; return p?.GetValue(r); }
        public event GetNotInListValueEventHandler GetNotInListValue { add => Properties.GetNotInListValue += value; remove => Properties.GetNotInListValue -= value; }
        public int ItemIndex
        {
            get { var rows = Properties.Rows; for (int i = 0; i < rows.Count; i++) if (Equals(Properties.GetRowValue(rows[i]), EditValue)) return i; return -1; }
            set { var rows = Properties.Rows; EditValue = value < 0 || value >= rows.Count ? null : Properties.GetRowValue(rows[value]); }
        }
        protected override Popup.PopupBaseForm CreatePopupForm() => new Popup.PopupLookUpEditForm(this);
    }

    public class PopupContainerEdit : PopupBaseEdit
    {
        public override string EditorTypeName => "PopupContainerEdit";
        public new RepositoryItemPopupContainerEdit Properties => (RepositoryItemPopupContainerEdit)base.Properties;
        public event QueryDisplayTextEventHandler QueryDisplayText { add => Properties.QueryDisplayText += value; remove => Properties.QueryDisplayText -= value; }
        public event QueryResultValueEventHandler QueryResultValue { add => Properties.QueryResultValue += value; remove => Properties.QueryResultValue -= value; }
        public PopupContainerControl PopupControl => Properties.PopupControl;
        protected override Popup.PopupBaseForm CreatePopupForm() => Properties.PopupControl == null ? null : new Popup.PopupContainerForm(this);
    }

    /// <summary>The panel a PopupContainerEdit shows as its drop-down.</summary>
    [ToolboxItem(true)]
    public class PopupContainerControl : PanelControl
    {
        public PopupContainerControl() { Visible = false; }
        public PopupContainerEdit OwnerEdit { get; internal set; }
    }

    /// <summary>A combo of check boxes; the value is the checked values joined by the separator (or a list).</summary>
    public class CheckedComboBoxEdit : PopupContainerEdit
    {
        public CheckedComboBoxEdit() { }
        public override string EditorTypeName => "CheckedComboBoxEdit";
        public new RepositoryItemCheckedComboBoxEdit Properties => (RepositoryItemCheckedComboBoxEdit)base.Properties;
        protected override Popup.PopupBaseForm CreatePopupForm() => new Popup.CheckedPopupContainerForm(this);
        /// <summary>The check list of the open popup.</summary>
        public CheckedListBoxControl InternalListBox() => (GetPopupEditForm() as Popup.CheckedPopupContainerForm)?.CheckedListBox;
        protected override void OnEditValueChanged() { Properties.SetCheckedFromValue(EditValue); base.OnEditValueChanged(); }
        /// <summary>Sets the value from the items' check states.</summary>
        public void RefreshEditValue() { SetEditValueByUser(Properties.GetCheckedItemsValue()); }
        public void SetEditValue(object value) { EditValue = value; }
        public void CheckAll() { foreach (CheckedListBoxItem i in Properties.Items) if (i.Enabled) i.Checked = true; RefreshEditValue(); }
        public void SetItemChecked(int index, bool value) { Properties.Items[index].Checked = value; RefreshEditValue(); }
        public override string DisplayText => Properties.GetDisplayText(EditValue);
    }

    /// <summary>A color editor: shows the color and picks one from a palette popup.</summary>
    public class ColorEdit : PopupBaseEdit
    {
        public override string EditorTypeName => "ColorEdit";
        public new RepositoryItemColorEdit Properties => (RepositoryItemColorEdit)base.Properties;
        public Color Color { get => EditValue is Color c ? c : Color.Empty; set => EditValue = value; }
        public event EventHandler ColorChanged;
        protected override void OnEditValueChanged() { base.OnEditValueChanged(); ColorChanged?.Invoke(this, EventArgs.Empty); }
        protected override Popup.PopupBaseForm CreatePopupForm() => new Popup.PopupColorForm(this);
        internal override TextEditStyles TextEditorStyle => TextEditStyles.HideTextEditor;
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var r = TextArea; r.Inflate(-1, -1);
            if (r.Width <= 0 || r.Height <= 0) return;
            using (var b = new SolidBrush(Color.IsEmpty ? Properties.AutomaticColor : Color)) e.Graphics.FillRectangle(b, r);
            e.Graphics.DrawRectangle(SystemPens.ControlDark, r);
        }
        internal override Rectangle TextArea { get { var r = base.TextArea; r.Inflate(-1, -1); return r; } }
        protected override void OnMouseDown(MouseEventArgs e) { base.OnMouseDown(e); if (e.Button == MouseButtons.Left && ButtonAt(e.Location) == null && !IsPopupOpen) ShowPopup(); }
    }
    public class ColorPickEdit : ColorEdit
    {
        public override string EditorTypeName => "ColorPickEdit";
        public new RepositoryItemColorPickEdit Properties => (RepositoryItemColorPickEdit)base.Properties;
        public event ColorPickDialogShowingEventHandler ColorPickDialogShowing { add => Properties.ColorPickDialogShowing += value; remove => Properties.ColorPickDialogShowing -= value; }
    }

    /// <summary>A numeric editor with up/down buttons, arrow keys and the mouse wheel.</summary>
    public class SpinEdit : ButtonEdit
    {
        public SpinEdit() { EditValue = 0m; }
        public override string EditorTypeName => "SpinEdit";
        public new RepositoryItemSpinEdit Properties => (RepositoryItemSpinEdit)base.Properties;
        public decimal Value
        {
            get { try { return EditValue == null || EditValue is DBNull ? 0m : Convert.ToDecimal(EditValue); } catch (FormatException) { return 0m; } }
            set => EditValue = Properties.Clamp(value);
        }
        public override object EditValue
        {
            get => base.EditValue;
            set
            {
                if (value is string s) { if (!decimal.TryParse(s, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.CurrentCulture, out var d)) { if (s.Length == 0 && Properties.AllowNullInput) base.EditValue = null; return; } value = d; }
                if (value != null && !(value is DBNull)) value = Properties.Clamp(Convert.ToDecimal(value));
                base.EditValue = value;
            }
        }
        public event EventHandler ValueChanged;
        public event SpinEventHandler Spin;
        protected override void OnEditValueChanged() { base.OnEditValueChanged(); ValueChanged?.Invoke(this, EventArgs.Empty); }
        protected override void OnTextBoxChanged() { }
        protected override void OnValidating(CancelEventArgs e) { base.OnValidating(e); Commit(); }
        protected override void OnLostFocus(EventArgs e) { base.OnLostFocus(e); Commit(); }
        /// <summary>Turns the typed text into the value (or restores the shown value if the text is no number).</summary>
        void Commit()
        {
            if (decimal.TryParse(box.Text, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.CurrentCulture, out var d)) SetEditValueByUser(Properties.Clamp(d));
            UpdateDisplay();
        }
        /// <summary>Steps the value by Increment (the Spin event may handle the step itself).</summary>
        public void DoSpin(bool up)
        {
            if (Properties.ReadOnly) return;
            var a = new SpinEventArgs(up);
            Spin?.Invoke(this, a);
            if (a.Handled) return;
            Commit(); SetEditValueByUser(Properties.Clamp(Value + (up ? Properties.Increment : -Properties.Increment)));
        }
        protected override void OnButtonPressed(EditorButton b)
        {
            if (b.Kind == ButtonPredefines.SpinUp || b.Kind == ButtonPredefines.Up || b.Kind == ButtonPredefines.SpinRight) DoSpin(true);
            else if (b.Kind == ButtonPredefines.SpinDown || b.Kind == ButtonPredefines.Down || b.Kind == ButtonPredefines.SpinLeft) DoSpin(false);
        }
        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled) return;
            if (e.KeyCode == Keys.Up) { DoSpin(true); e.Handled = true; }
            else if (e.KeyCode == Keys.Down) { DoSpin(false); e.Handled = true; }
            else if (e.KeyCode == Keys.Enter) Commit();
        }
        protected override void OnMouseWheel(MouseEventArgs e) { base.OnMouseWheel(e); if (Properties.AllowMouseWheel && ContainsFocus) DoSpin(e.Delta > 0); }
    }

    public class MemoEdit : TextEdit
    {
        public MemoEdit() { box.Multiline = true; Size = new Size(100, 96); OnPropertiesChanged(); }
        public override string EditorTypeName => "MemoEdit";
        public new RepositoryItemMemoEdit Properties => (RepositoryItemMemoEdit)base.Properties;
        public string[] Lines { get => box.Lines; set => box.Lines = value; }
        protected internal override void OnPropertiesChanged()
        {
            if (box == null) return;
            var p = Properties;
            box.Multiline = true; box.ScrollBars = p.ScrollBars; box.WordWrap = p.WordWrap; box.AcceptsReturn = p.AcceptsReturn; box.AcceptsTab = p.AcceptsTab;
            base.OnPropertiesChanged();
        }
        protected override Size DefaultSize => new Size(100, 96);
    }

    public class BaseCheckEdit : BaseEdit
    {
        public BaseCheckEdit() { SetStyle(ControlStyles.Selectable | ControlStyles.StandardClick, true); TabStop = true; BackColor = Color.Transparent; }
    }

    /// <summary>A check box or radio button (CheckStyle Radio; RadioGroupIndex joins radios of one parent).</summary>
    public class CheckEdit : BaseCheckEdit
    {
        public CheckEdit() { EditValue = false; }
        public override string EditorTypeName => "CheckEdit";
        public new RepositoryItemCheckEdit Properties => (RepositoryItemCheckEdit)base.Properties;
        public event EventHandler CheckedChanged;
        public event EventHandler CheckStateChanged;
        public CheckState CheckState { get => Properties.GetCheckState(EditValue); set => EditValue = Properties.GetValueByState(value); }
        public bool Checked { get => CheckState == CheckState.Checked; set => CheckState = value ? CheckState.Checked : CheckState.Unchecked; }
        public override string Text { get => Properties.Caption; set => Properties.Caption = value; }
        protected override void OnEditValueChanged()
        {
            base.OnEditValueChanged();
            if (Checked && Properties.RadioGroupIndex >= 0 && Parent != null)
                foreach (Control c in Parent.Controls)
                    if (c != this && c is CheckEdit o && o.Properties.RadioGroupIndex == Properties.RadioGroupIndex && o.Checked) o.Checked = false;
            Properties.RaiseCheckedChanged(this);
            CheckedChanged?.Invoke(this, EventArgs.Empty);
            CheckStateChanged?.Invoke(this, EventArgs.Empty);
        }
        public void Toggle()
        {
            if (Properties.ReadOnly) return;
            if (Properties.IsRadio || Properties.RadioGroupIndex >= 0) { if (!Checked) SetEditValueByUser(Properties.ValueChecked); return; }
            var next = CheckState == CheckState.Unchecked ? CheckState.Checked : CheckState == CheckState.Checked && Properties.AllowGrayed ? CheckState.Indeterminate : CheckState.Unchecked;
            SetEditValueByUser(Properties.GetValueByState(next));
        }
        protected override void OnClick(EventArgs e) { Focus(); Toggle(); base.OnClick(e); }
        protected override void OnKeyDown(KeyEventArgs e) { base.OnKeyDown(e); if (!e.Handled && e.KeyCode == Keys.Space) { Toggle(); e.Handled = true; } }
        protected override bool ProcessMnemonic(char charCode)
        {
            if (CanSelect && IsMnemonic(charCode, Properties.Caption)) { Focus(); Toggle(); return true; }
            return base.ProcessMnemonic(charCode);
        }
        protected override void OnGotFocus(EventArgs e) { base.OnGotFocus(e); Invalidate(); }
        protected override void OnLostFocus(EventArgs e) { base.OnLostFocus(e); Invalidate(); }
        protected internal override void OnPropertiesChanged() { base.OnPropertiesChanged(); if (Properties.AutoWidth) Width = GetPreferredSize(Size.Empty).Width; }
        public override Size GetPreferredSize(Size proposed) { var t = TextRenderer.MeasureText(Properties.Caption, Font); return new Size(t.Width + 22, Math.Max(19, t.Height + 4)); }
        protected override void OnPaint(PaintEventArgs e)
        {
            FillBack(e.Graphics, BackColor);
            var glyph = new Rectangle(1, (Height - 13) / 2, 13, 13);
            if (Properties.GlyphVerticalAlignment == VertAlignment.Top) glyph.Y = 2;
            if (Properties.IsRadio) ControlPaint.DrawRadioButton(e.Graphics, glyph, (Checked ? ButtonState.Checked : ButtonState.Normal) | (Enabled ? 0 : ButtonState.Inactive));
            else ControlPaint.DrawCheckBox(e.Graphics, glyph, (CheckState == CheckState.Checked ? ButtonState.Checked : CheckState == CheckState.Indeterminate ? ButtonState.Checked | ButtonState.Inactive : ButtonState.Normal) | (Enabled ? 0 : ButtonState.Inactive) | ButtonState.Flat);
            var textBounds = new Rectangle(glyph.Right + 4, 0, Width - glyph.Right - 4, Height);
            var a = Properties.Appearance;
            var flags = TextFormatFlags.VerticalCenter | (a.TextOptions.WordWrap == WordWrap.Wrap ? TextFormatFlags.WordBreak : TextFormatFlags.SingleLine | TextFormatFlags.EndEllipsis);
            if (a.TextOptions.VAlignment == VertAlignment.Top) flags = (flags & ~TextFormatFlags.VerticalCenter) | TextFormatFlags.Top;
            TextRenderer.DrawText(e.Graphics, Properties.Caption, Font, textBounds, Enabled ? ForeColor : SystemColors.GrayText, flags);
            if (Focused && ShowFocusCues) ControlPaint.DrawFocusRectangle(e.Graphics, new Rectangle(textBounds.X - 1, 1, Math.Min(textBounds.Width, TextRenderer.MeasureText(Properties.Caption, Font).Width + 2), Height - 2));
        }
        protected override Size DefaultSize => new Size(75, 19);
    }

    /// <summary>A group of radio buttons built from Properties.Items; the value is the chosen item's Value.</summary>
    public class RadioGroup : BaseEdit
    {
        readonly List<RadioButton> buttons = new List<RadioButton>();
        int selectedIndex = -1;
        bool building;
        public RadioGroup() { Size = new Size(100, 96); }
        public override string EditorTypeName => "RadioGroup";
        public new RepositoryItemRadioGroup Properties => (RepositoryItemRadioGroup)base.Properties;
        public event EventHandler SelectedIndexChanged { add => Properties.SelectedIndexChanged += value; remove => Properties.SelectedIndexChanged -= value; }
        public int SelectedIndex
        {
            get => selectedIndex;
            set
            {
                // Items may share a value (often null): the index chosen is kept, not the first item with that value.
                int i = value >= 0 && value < Properties.Items.Count ? value : -1;
                settingIndex = i;
                try { EditValue = i >= 0 ? Properties.Items[i].Value : null; } finally { settingIndex = -2; }
                SetIndex(i);
            }
        }
        int settingIndex = -2;
        void SetIndex(int i)
        {
            if (i == selectedIndex) return;
            selectedIndex = i;
            for (int k = 0; k < buttons.Count; k++) buttons[k].Checked = k == i;
            Properties.RaiseSelectedIndexChanged(this);
        }
        protected override void OnEditValueChanged() { SetIndex(settingIndex != -2 ? settingIndex : Properties.Items.GetItemIndexByValue(EditValue)); base.OnEditValueChanged(); }
        protected internal override void OnPropertiesChanged() { if (Properties == null) return; Rebuild(); base.OnPropertiesChanged(); }
        void Rebuild()
        {
            if (building) return;
            building = true;
            SuspendLayout();
            foreach (var b in buttons) { Controls.Remove(b); b.Dispose(); }
            buttons.Clear();
            for (int i = 0; i < Properties.Items.Count; i++)
            {
                var item = Properties.Items[i];
                int idx = i;
                var rb = new RadioButton { Text = item.Description, Enabled = item.Enabled, Visible = item.Visible, AutoSize = false, BackColor = Color.Transparent, Tag = item, UseMnemonic = true };
                rb.CheckedChanged += (s, e) => { if (!building && rb.Checked && selectedIndex != idx && !Properties.ReadOnly) { settingIndex = idx; try { SetEditValueByUser(Properties.Items[idx].Value); } finally { settingIndex = -2; } SetIndex(idx); } else if (Properties.ReadOnly && rb.Checked && selectedIndex != idx) rb.Checked = false; };
                buttons.Add(rb); Controls.Add(rb);
            }
            selectedIndex = Properties.Items.GetItemIndexByValue(EditValue);
            for (int k = 0; k < buttons.Count; k++) buttons[k].Checked = k == selectedIndex;
            building = false;
            ResumeLayout(true);
        }
        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            int n = buttons.Count; if (n == 0) return;
            var r = Rectangle.Inflate(ClientRectangle, -2, -2);
            if (Properties.ItemsLayout == RadioGroupItemsLayout.Flow)
            {
                int x = r.X, y = r.Y, h = Math.Max(19, Font.Height + 4);
                foreach (var b in buttons)
                {
                    int w = TextRenderer.MeasureText(b.Text, Font).Width + 24 + Properties.ColumnIndent;
                    if (x > r.X && x + w > r.Right) { x = r.X; y += h; }
                    b.SetBounds(x, y, w, h); x += w;
                }
                return;
            }
            int cols = Properties.Columns > 0 ? Math.Min(Properties.Columns, n) : 1;
            int rows = (n + cols - 1) / cols;
            int cw = r.Width / cols, rh = Math.Max(1, r.Height / rows);
            int bh = Math.Min(rh, Math.Max(19, Font.Height + 6)), dy = Properties.ItemVertAlignment == RadioItemVertAlignment.Center ? (rh - bh) / 2 : 0;
            for (int i = 0; i < n; i++)
                buttons[i].SetBounds(r.X + (i % cols) * cw + (i % cols == 0 ? 0 : Properties.ColumnIndent), r.Y + (i / cols) * rh + dy, cw, bh);
        }
        protected override void OnPaint(PaintEventArgs e) { FillBack(e.Graphics, Properties.Appearance.Options.UseBackColor ? Properties.Appearance.BackColor : BackColor); base.OnPaint(e); }
        public List<RadioButton> ItemControls => buttons;
    }

    /// <summary>Shows an image (EditValue is an Image or its bytes).</summary>
    public class PictureEdit : BaseEdit
    {
        public PictureEdit() { }
        public override string EditorTypeName => "PictureEdit";
        public new RepositoryItemPictureEdit Properties => (RepositoryItemPictureEdit)base.Properties;
        public Image Image
        {
            get
            {
                if (EditValue is Image i) return i;
                if (EditValue is byte[] b && b.Length > 0) using (var m = new System.IO.MemoryStream(b)) return Image.FromStream(m);
                return null;
            }
            set => EditValue = value;
        }
        public Utils.Svg.SvgImage SvgImage { get; set; }
        public Size SvgImageSize { get => Properties.SvgImageSize; set { Properties.SvgImageSize = value; Invalidate(); } }
        public SvgImageColorizationMode SvgImageColorizationMode { get; set; }
        public BorderStyles BorderStyle { get => Properties.BorderStyle; set => Properties.BorderStyle = value; }
        public void LoadImage(string path) { EditValue = Image.FromFile(path); }
        internal static Rectangle Fit(Size img, Rectangle r, PictureSizeMode mode)
        {
            switch (mode)
            {
                case PictureSizeMode.Stretch: return r;
                case PictureSizeMode.Zoom:
                case PictureSizeMode.Squeeze:
                    if (mode == PictureSizeMode.Squeeze && img.Width <= r.Width && img.Height <= r.Height) goto default;
                    double s = Math.Min((double)r.Width / Math.Max(1, img.Width), (double)r.Height / Math.Max(1, img.Height));
                    int w = (int)(img.Width * s), h = (int)(img.Height * s);
                    return new Rectangle(r.X + (r.Width - w) / 2, r.Y + (r.Height - h) / 2, w, h);
                case PictureSizeMode.StretchHorizontal: return new Rectangle(r.X, r.Y + (r.Height - img.Height) / 2, r.Width, img.Height);
                case PictureSizeMode.StretchVertical: return new Rectangle(r.X + (r.Width - img.Width) / 2, r.Y, img.Width, r.Height);
                default: return new Rectangle(r.X + (r.Width - img.Width) / 2, r.Y + (r.Height - img.Height) / 2, img.Width, img.Height);
            }
        }
        protected override void OnPaint(PaintEventArgs e)
        {
            FillBack(e.Graphics, Properties.Appearance.Options.UseBackColor ? Properties.Appearance.BackColor : BackColor);
            var img = Image ?? (SvgImage == null ? null : SvgImage.Render(Properties.SvgImageSize.IsEmpty ? ClientSize : Properties.SvgImageSize));
            if (img != null)
            {
                var r = Fit(img.Size, ClientRectangle, Properties.SizeMode);
                if (Properties.SizeMode == PictureSizeMode.Clip) r.Location = AlignIn(img.Size, ClientRectangle, Properties.PictureAlignment);
                e.Graphics.InterpolationMode = Properties.PictureInterpolationMode == 0 ? System.Drawing.Drawing2D.InterpolationMode.Default : Properties.PictureInterpolationMode;
                e.Graphics.DrawImage(img, r);
            }
            base.OnPaint(e);
        }
        static Point AlignIn(Size s, Rectangle r, ContentAlignment a)
        {
            int x = (a & (ContentAlignment.TopLeft | ContentAlignment.MiddleLeft | ContentAlignment.BottomLeft)) != 0 ? r.X : (a & (ContentAlignment.TopRight | ContentAlignment.MiddleRight | ContentAlignment.BottomRight)) != 0 ? r.Right - s.Width : r.X + (r.Width - s.Width) / 2;
            int y = (a & (ContentAlignment.TopLeft | ContentAlignment.TopCenter | ContentAlignment.TopRight)) != 0 ? r.Y : (a & (ContentAlignment.BottomLeft | ContentAlignment.BottomCenter | ContentAlignment.BottomRight)) != 0 ? r.Bottom - s.Height : r.Y + (r.Height - s.Height) / 2;
            return new Point(x, y);
        }
    }

    /// <summary>A progress bar whose Position runs from Properties.Minimum to Maximum.</summary>
    public class ProgressBarControl : BaseEdit
    {
        public ProgressBarControl() { EditValue = 0; Size = new Size(100, 18); }
        public override string EditorTypeName => "ProgressBarControl";
        public new RepositoryItemProgressBar Properties => (RepositoryItemProgressBar)base.Properties;
        public event EventHandler PositionChanged;
        public int Position
        {
            get => EditValue == null ? 0 : Convert.ToInt32(EditValue);
            set => EditValue = Math.Max(Properties.Minimum, Math.Min(Properties.Maximum, value));
        }
        public void PerformStep() { Position += Properties.Step; }
        public void Increment(int value) { Position += value; }
        public void Decrement(int value) { Position -= value; }
        public void ResetProgress() { Position = Properties.Minimum; }
        int shownPosition;
        /// <summary>PositionChanged carries the old and new position (as ChangingEventArgs).</summary>
        protected override void OnEditValueChanged() { base.OnEditValueChanged(); var args = new ChangingEventArgs(shownPosition, Position); shownPosition = Position; PositionChanged?.Invoke(this, args); }
        protected override void OnPaint(PaintEventArgs e)
        {
            FillBack(e.Graphics, Properties.Appearance.Options.UseBackColor ? Properties.Appearance.BackColor : SystemColors.Control);
            var r = Rectangle.Inflate(ClientRectangle, -2, -2);
            int span = Properties.Maximum - Properties.Minimum;
            int w = span <= 0 ? 0 : (int)((long)r.Width * (Position - Properties.Minimum) / span);
            var c1 = Properties.StartColor.IsEmpty ? SystemColors.Highlight : Properties.StartColor;
            var c2 = Properties.EndColor.IsEmpty ? c1 : Properties.EndColor;
            if (w > 0)
                using (var b = new System.Drawing.Drawing2D.LinearGradientBrush(new Rectangle(r.X, r.Y, Math.Max(1, r.Width), r.Height), c1, c2, 0f))
                {
                    if (Properties.ProgressViewStyle == ProgressViewStyle.Broken)
                        for (int x = 0; x < w; x += 10) e.Graphics.FillRectangle(b, r.X + x, r.Y, Math.Min(8, w - x), r.Height);
                    else e.Graphics.FillRectangle(b, r.X, r.Y, w, r.Height);
                }
            if (Properties.ShowTitle)
                TextRenderer.DrawText(e.Graphics, DisplayText, Properties.Appearance.Options.UseFont ? Properties.Appearance.Font : Font, ClientRectangle, ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
            base.OnPaint(e);
        }
    }

    // ------------------------------------------------------------ editor events in this namespace
    public class CustomItemDisplayTextEventArgs : EventArgs
    {
        public CustomItemDisplayTextEventArgs(RepositoryItem item, object value, string displayText) { Properties = item; Item = value; Value = value; DisplayText = displayText; }
        /// <summary>The list item whose text is asked for.</summary>
        public object Item { get; }
        public RepositoryItem Properties { get; }
        public object Value { get; }
        public string DisplayText { get; set; }
    }
    public delegate void CustomItemDisplayTextEventHandler(object sender, CustomItemDisplayTextEventArgs e);

    public class ListBoxDrawItemEventArgs : EventArgs
    {
        readonly Action<ListBoxDrawItemEventArgs> defaultDraw;
        public ListBoxDrawItemEventArgs(Graphics g, AppearanceObject appearance, Rectangle bounds, object item, int index, DrawItemState state)
        { Graphics = g; Appearance = appearance; Bounds = bounds; Item = item; Index = index; State = state; Cache = new Utils.Drawing.GraphicsCache(g); }
        internal ListBoxDrawItemEventArgs(Graphics g, AppearanceObject appearance, Rectangle bounds, object item, int index, DrawItemState state, Action<ListBoxDrawItemEventArgs> defaultDraw)
            : this(g, appearance, bounds, item, index, state) { this.defaultDraw = defaultDraw; }
        public Graphics Graphics { get; }
        public Utils.Drawing.GraphicsCache Cache { get; }
        public AppearanceObject Appearance { get; }
        public Rectangle Bounds { get; }
        public object Item { get; }
        public int Index { get; }
        public DrawItemState State { get; }
        public bool Handled { get; set; }
        /// <summary>Draws the item as the list would without a handler.</summary>
        public void DefaultDraw() { if (defaultDraw != null) defaultDraw(this); else DrawDefaultItem(); Handled = true; }
        internal void DrawDefaultItem()
        {
            bool sel = (State & DrawItemState.Selected) != 0;
            Graphics.FillRectangle(sel ? SystemBrushes.Highlight : new SolidBrush(Appearance.Options.UseBackColor ? Appearance.BackColor : SystemColors.Window), Bounds);
            TextRenderer.DrawText(Graphics, Convert.ToString(Item), Appearance.Font, Bounds, sel ? SystemColors.HighlightText : Appearance.Options.UseForeColor ? Appearance.ForeColor : SystemColors.WindowText, TextFormatFlags.VerticalCenter | TextFormatFlags.Left);
            Handled = true;
        }
    }
    public delegate void ListBoxDrawItemEventHandler(object sender, ListBoxDrawItemEventArgs e);
}

namespace DevExpress.XtraEditors.ViewInfo
{
    /// <summary>Layout facts of a painted control.</summary>
    public class BaseControlViewInfo
    {
        public BaseControlViewInfo(BaseControl owner) { Owner = owner; Bounds = owner.ClientRectangle; ContentRect = owner.ContentRect; ClientRect = owner.ContentRect; }
        public BaseControlViewInfo(Rectangle bounds) { Bounds = bounds; ContentRect = bounds; ClientRect = bounds; }
        public BaseControl Owner { get; }
        public Rectangle Bounds { get; set; }
        public Rectangle ContentRect { get; protected set; }
        public Rectangle ClientRect { get; protected set; }
    }
    /// <summary>Item layout of a checked list box: which item and check box lie under a point.</summary>
    public class CheckedListBoxViewInfo : BaseControlViewInfo
    {
        readonly BaseCheckedListBoxControl list;
        public CheckedListBoxViewInfo(BaseCheckedListBoxControl owner) : base(owner) { list = owner; }
        /// <summary>The item under a point of the control (its check box as drawn), or null.</summary>
        public object GetItemInfoByPoint(Point p)
        {
            var lb = list.InnerList;
            var o = list.PointToClient(lb.PointToScreen(Point.Empty));
            var q = new Point(p.X - o.X, p.Y - o.Y);
            int i = lb.IndexFromPoint(q);
            if (i < 0) return null;
            var r = lb.GetItemRectangle(i);
            if (!r.Contains(q)) return null;
            r.Offset(o);
            return new CheckedItemInfo(i, r, new Rectangle(r.X + 2, r.Y + (r.Height - 13) / 2, 13, 13));
        }
        public class CheckedItemInfo
        {
            public CheckedItemInfo(int index, Rectangle bounds, Rectangle check) { Index = index; Bounds = bounds; CheckArgs = new Utils.Drawing.ObjectInfoArgs { Bounds = check }; }
            public int Index { get; }
            public Rectangle Bounds { get; }
            public Utils.Drawing.ObjectInfoArgs CheckArgs { get; }
        }
    }
    /// <summary>Layout and error-icon state of an editor or of a grid cell drawn with an editor.</summary>
    public class BaseEditViewInfo : BaseControlViewInfo
    {
        public BaseEditViewInfo(BaseEdit e) : base(e) { }
        public BaseEditViewInfo(Repository.RepositoryItem item, Rectangle bounds) : base(bounds) { Item = item; }
        public Repository.RepositoryItem Item { get; }
        public object EditValue { get; set; }
        public bool ShowErrorIcon { get; set; }
        public Image ErrorIcon { get; set; }
        public string ErrorIconText { get; set; }
        public bool FillBackground { get; set; }
        public Rectangle ErrorIconBounds { get; private set; }
        /// <summary>Places the error icon at the right of the content when it is shown.</summary>
        public virtual void CalcViewInfo(Graphics g)
        {
            var r = Bounds;
            ErrorIconBounds = ShowErrorIcon && ErrorIcon != null ? new Rectangle(r.Right - ErrorIcon.Width - 2, r.Y + (r.Height - ErrorIcon.Height) / 2, ErrorIcon.Width, ErrorIcon.Height) : Rectangle.Empty;
            ContentRect = ErrorIconBounds.IsEmpty ? r : new Rectangle(r.X, r.Y, r.Width - ErrorIconBounds.Width - 4, r.Height);
        }
    }
    public class PopupContainerEditViewInfo : BaseEditViewInfo { public PopupContainerEditViewInfo(BaseEdit e) : base(e) { } }
}

namespace DevExpress.XtraEditors.Drawing
{
    /// <summary>A painter object named when registering custom editors.</summary>
    public class BaseEditPainter { }
    /// <summary>
    /// Both painter classes are empty in this stub. DevExpress painters carry the methods that draw
    /// their editors.
    /// </summary>
    public class ButtonEditPainter : BaseEditPainter { }
}
