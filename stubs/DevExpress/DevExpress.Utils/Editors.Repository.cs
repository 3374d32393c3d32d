// Stand-in for DevExpress DevExpress.XtraEditors.Repository (editor settings objects) and .Registrator (editor registry).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;

namespace DevExpress.XtraEditors.Registrator
{
    [AttributeUsage(AttributeTargets.Class)]
    public class UserRepositoryItemAttribute : Attribute
    {
        public UserRepositoryItemAttribute(string registerMethodName) { RegisterMethodName = registerMethodName; }
        public string RegisterMethodName { get; }
    }

    public class EditorClassInfo
    {
        public EditorClassInfo(string name, Type editorType, Type propertiesType, Type viewInfoType, object painter, bool designTimeVisible)
        { Name = name; EditorType = editorType; PropertiesType = propertiesType; ViewInfoType = viewInfoType; Painter = painter; DesignTimeVisible = designTimeVisible; }
        public EditorClassInfo(string name, Type editorType, Type propertiesType, Type viewInfoType, object painter, bool designTimeVisible, Image image)
            : this(name, editorType, propertiesType, viewInfoType, painter, designTimeVisible) { Image = image; }
        public string Name { get; }
        public Type EditorType { get; }
        public Type PropertiesType { get; }
        public Type ViewInfoType { get; }
        public object Painter { get; }
        public bool DesignTimeVisible { get; }
        public Image Image { get; }
    }

    public class EditorClassInfoCollection : List<EditorClassInfo>
    {
        public EditorClassInfo this[string name] { get { for (int i = Count - 1; i >= 0; i--) if (this[i].Name == name) return this[i]; return null; } }
        public bool Contains(string name) => this[name] != null;
    }

    /// <summary>Editor name to editor/settings type table; an editor creates its Properties from its entry.</summary>
    public class EditorRegistrationInfo
    {
        public static EditorRegistrationInfo Default { get; } = new EditorRegistrationInfo();
        public EditorClassInfoCollection Editors { get; } = new EditorClassInfoCollection();
        EditorRegistrationInfo()
        {
            // Only these fourteen editors are registered, each with no view-info type and no
            // painter; the DevExpress registry also lists editors such as DateEdit and ColorEdit
            // and gives each its view-info and painter classes, so CreateEditor here finds no
            // entry for the ColorEdit or PopupBaseEdit names.
            void Reg(string n, Type e, Type p) => Editors.Add(new EditorClassInfo(n, e, p, null, null, true));
            Reg("TextEdit", typeof(TextEdit), typeof(Repository.RepositoryItemTextEdit));
            Reg("ButtonEdit", typeof(ButtonEdit), typeof(Repository.RepositoryItemButtonEdit));
            Reg("ComboBoxEdit", typeof(ComboBoxEdit), typeof(Repository.RepositoryItemComboBox));
            Reg("ImageComboBoxEdit", typeof(ImageComboBoxEdit), typeof(Repository.RepositoryItemImageComboBox));
            Reg("LookUpEdit", typeof(LookUpEdit), typeof(Repository.RepositoryItemLookUpEdit));
            Reg("PopupContainerEdit", typeof(PopupContainerEdit), typeof(Repository.RepositoryItemPopupContainerEdit));
            Reg("CheckedComboBoxEdit", typeof(CheckedComboBoxEdit), typeof(Repository.RepositoryItemCheckedComboBoxEdit));
            Reg("ColorPickEdit", typeof(ColorPickEdit), typeof(Repository.RepositoryItemColorPickEdit));
            Reg("SpinEdit", typeof(SpinEdit), typeof(Repository.RepositoryItemSpinEdit));
            Reg("MemoEdit", typeof(MemoEdit), typeof(Repository.RepositoryItemMemoEdit));
            Reg("CheckEdit", typeof(CheckEdit), typeof(Repository.RepositoryItemCheckEdit));
            Reg("RadioGroup", typeof(RadioGroup), typeof(Repository.RepositoryItemRadioGroup));
            Reg("PictureEdit", typeof(PictureEdit), typeof(Repository.RepositoryItemPictureEdit));
            Reg("ProgressBarControl", typeof(ProgressBarControl), typeof(Repository.RepositoryItemProgressBar));
        }
    }
}

namespace DevExpress.XtraEditors.Mask
{
    public enum MaskType { None, DateTime, DateTimeAdvancingCaret, Numeric, RegEx, Regular, Simple, Custom, TimeSpan, TimeSpanAdvancingCaret }
    public enum AutoCompleteType { Default, None, Strong, Optimistic }

    public class MaskProperties
    {
        public MaskType MaskType { get; set; }
        public string EditMask { get; set; } = "";
        public bool UseMaskAsDisplayFormat { get; set; }
        public bool IgnoreMaskBlank { get; set; } = true;
        public bool SaveLiteral { get; set; } = true;
        public bool ShowPlaceHolders { get; set; } = true;
        public char PlaceHolder { get; set; } = '_';
        public bool BeepOnError { get; set; }
        public AutoCompleteType AutoComplete { get; set; }
        public System.Globalization.CultureInfo Culture { get; set; }
        /// <summary>Whether the text can still become valid as the user types (a numeric mask allows only digits, one
        /// decimal separator, group separators, a leading sign and a trailing percent sign).</summary>
        public bool IsPartialMatch(string text)
        {
            if (MaskType != MaskType.Numeric || string.IsNullOrEmpty(text)) return true;
            var nf = (Culture ?? System.Globalization.CultureInfo.CurrentCulture).NumberFormat;
            string dec = System.Text.RegularExpressions.Regex.Escape(nf.NumberDecimalSeparator), grp = System.Text.RegularExpressions.Regex.Escape(nf.NumberGroupSeparator);
            return System.Text.RegularExpressions.Regex.IsMatch(text, "^[-+]?[0-9" + grp + "]*(" + dec + "[0-9]*)?%?$");
        }
        /// <summary>Whether the text fits the mask (numeric and regular-expression masks are checked).</summary>
        public bool IsMatch(string text)
        {
            if (string.IsNullOrEmpty(text)) return IgnoreMaskBlank;
            switch (MaskType)
            {
                case MaskType.Numeric:
                    return decimal.TryParse(text, System.Globalization.NumberStyles.Any, Culture ?? System.Globalization.CultureInfo.CurrentCulture, out _)
                        || double.TryParse(text, System.Globalization.NumberStyles.Any, Culture ?? System.Globalization.CultureInfo.CurrentCulture, out _);
                case MaskType.RegEx: return System.Text.RegularExpressions.Regex.IsMatch(text, "^(?:" + EditMask + ")$");
                default: return true;
            }
        }
    }

    /// <summary>Mask settings given by name.</summary>
    public class MaskSettings
    {
        readonly Dictionary<string, object> values = new Dictionary<string, object>();
        readonly MaskProperties mask;
        public MaskSettings(MaskProperties mask) { this.mask = mask; }
        public void Set(string name, object value)
        {
            values[name] = value;
            if (name == "MaskManagerType" && value as Type == typeof(Data.Mask.NumericMaskManager)) mask.MaskType = MaskType.Numeric;
            else if (name == "mask") mask.EditMask = Convert.ToString(value);
        }
        public object Get(string name) => values.TryGetValue(name, out var v) ? v : null;
        public T Get<T>(string name) => values.TryGetValue(name, out var v) ? (T)v : default(T);
    }
}

namespace DevExpress.XtraEditors
{
    public enum PopupWidthMode { Default, ContentWidth, UseEditorWidth }
}

namespace DevExpress.XtraEditors.Repository
{
    public enum EditValueTypeCollection { CSV, List }

    /// <summary>Settings shared by an editor and the cells of grids that use it.</summary>
    public class RepositoryItem : Component, ISupportInitialize
    {
        int lockCount;
        bool readOnly, allowFocused = true, autoHeight = true, enabled = true;
        BorderStyles border;
        public RepositoryItem()
        {
            Appearance.Changed += (s, e) => OnPropertiesChanged();
            LookAndFeel = new UserLookAndFeel(this);
        }
        public virtual string EditorTypeName => "";
        public BaseEdit OwnerEdit { get; private set; }
        internal void SetOwner(BaseEdit e) { OwnerEdit = e; }
        public string Name { get; set; }
        public object Tag { get; set; }
        public bool ReadOnly { get => readOnly; set { readOnly = value; OnPropertiesChanged(); } }
        public bool Enabled { get => enabled; set { enabled = value; OnPropertiesChanged(); } }
        public bool AllowFocused { get => allowFocused; set { allowFocused = value; OnPropertiesChanged(); } }
        public bool AutoHeight { get => autoHeight; set { autoHeight = value; OnPropertiesChanged(); } }
        public BorderStyles BorderStyle { get => border; set { border = value; OnPropertiesChanged(); } }
        public bool UseReadOnlyAppearance { get; set; } = true;
        public bool AllowMouseWheel { get; set; } = true;
        public string NullText { get; set; } = "";
        public bool ExportMode { get; set; }
        public EditValueChangedFiringMode EditValueChangedFiringMode { get; set; }
        public int EditValueChangedDelay { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public AppearanceObject AppearanceDisabled { get; } = new AppearanceObject();
        public AppearanceObject AppearanceFocused { get; } = new AppearanceObject();
        public AppearanceObject AppearanceReadOnly { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; }
        public FormatInfo DisplayFormat { get; } = new FormatInfo();
        public FormatInfo EditFormat { get; } = new FormatInfo();
        /// <summary>
        /// In this stub IsLoading reads the same counter as IsLockUpdate, so it is also true inside
        /// BeginUpdate/EndUpdate; in DevExpress IsLoading reports only the BeginInit/EndInit span.
        /// </summary>
        public bool IsLoading => lockCount > 0;
        public bool IsLockUpdate => lockCount > 0;

        public event EventHandler EditValueChanged;
        public event ChangingEventHandler EditValueChanging;
        public event CustomDisplayTextEventHandler CustomDisplayText;
        public event ConvertEditValueEventHandler FormatEditValue;
        public event ConvertEditValueEventHandler ParseEditValue;
        public event EventHandler Click;
        public event EventHandler DoubleClick;
        public event KeyEventHandler KeyDown;
        public event EventHandler PropertiesChanged;

        internal void RaiseEditValueChanged(object sender) => EditValueChanged?.Invoke(sender, EventArgs.Empty);
        internal void RaiseEditValueChanging(object sender, ChangingEventArgs e) => EditValueChanging?.Invoke(sender, e);
        internal void RaiseClick(object sender, EventArgs e) => Click?.Invoke(sender, e);
        internal void RaiseDoubleClick(object sender, EventArgs e) => DoubleClick?.Invoke(sender, e);
        internal void RaiseKeyDown(object sender, KeyEventArgs e) => KeyDown?.Invoke(sender, e);
        internal object RaiseParse(object v) { if (ParseEditValue == null) return v; var a = new ConvertEditValueEventArgs(v); ParseEditValue(this, a); return a.Value; }

        /// <summary>The text shown for a value: format, then the CustomDisplayText event.</summary>
        public virtual string GetDisplayText(object editValue) { return GetDisplayText(DisplayFormat, editValue); }
        public virtual string GetDisplayText(FormatInfo format, object editValue)
        {
            if (FormatEditValue != null) { var a = new ConvertEditValueEventArgs(editValue); FormatEditValue(this, a); editValue = a.Value; }
            string text = editValue == null || editValue is DBNull ? NullText : format.GetDisplayText(editValue);
            return RaiseCustomDisplayText(editValue, text);
        }
        protected string RaiseCustomDisplayText(object editValue, string text)
        {
            if (CustomDisplayText != null) { var a = new CustomDisplayTextEventArgs(editValue, text); CustomDisplayText(OwnerEdit ?? (object)this, a); text = a.DisplayText; }
            return text;
        }

        /// <summary>Makes a new editor of this kind with these settings (used by grids for in-place editing).</summary>
        public virtual BaseEdit CreateEditor()
        {
            var info = Registrator.EditorRegistrationInfo.Default.Editors[EditorTypeName];
            var e = (BaseEdit)Activator.CreateInstance(info.EditorType);
            e.Properties.Assign(this);
            return e;
        }

        public virtual void Assign(RepositoryItem item)
        {
            if (item == null) return;
            BeginUpdate();
            readOnly = item.readOnly; enabled = item.enabled; allowFocused = item.allowFocused; autoHeight = item.autoHeight; border = item.border;
            NullText = item.NullText; UseReadOnlyAppearance = item.UseReadOnlyAppearance; EditValueChangedFiringMode = item.EditValueChangedFiringMode;
            Appearance.Assign(item.Appearance); AppearanceDisabled.Assign(item.AppearanceDisabled); AppearanceFocused.Assign(item.AppearanceFocused); AppearanceReadOnly.Assign(item.AppearanceReadOnly);
            DisplayFormat.FormatType = item.DisplayFormat.FormatType; DisplayFormat.FormatString = item.DisplayFormat.FormatString;
            EditFormat.FormatType = item.EditFormat.FormatType; EditFormat.FormatString = item.EditFormat.FormatString;
            EditValueChanged += (s, e) => item.EditValueChanged?.Invoke(s, e);
            EditValueChanging += (s, e) => item.EditValueChanging?.Invoke(s, e);
            if (item.CustomDisplayText != null) CustomDisplayText += item.CustomDisplayText;
            EndUpdate();
        }
        public void BeginUpdate() { lockCount++; }
        public void EndUpdate() { if (--lockCount <= 0) { lockCount = 0; OnPropertiesChanged(); } }
        public void CancelUpdate() { if (lockCount > 0) lockCount--; }
        /// <summary>True between BeginInit and EndInit (while a designer sets the item up).</summary>
        public bool IsInitializing { get; private set; }
        public virtual void BeginInit() { lockCount++; IsInitializing = true; }
        public virtual void EndInit() { IsInitializing = false; EndUpdate(); }
        protected internal virtual void OnPropertiesChanged()
        {
            if (lockCount > 0) return;
            PropertiesChanged?.Invoke(this, EventArgs.Empty);
            // The editor shows the change on its own UI thread; a disposed editor (whose finalizer may still change its
            // items) shows nothing.
            var owner = OwnerEdit;
            if (owner == null || owner.IsDisposed || owner.Disposing) return;
            if (owner.InvokeRequired) owner.BeginInvoke((Action)owner.OnPropertiesChanged);
            else owner.OnPropertiesChanged();
        }
        public virtual RepositoryItem Clone() { var r = (RepositoryItem)Activator.CreateInstance(GetType()); r.Assign(this); return r; }
    }

    public class RepositoryItemTextEdit : RepositoryItem
    {
        string nullPrompt = ""; char pwd; bool usePwd; int maxLength; CharacterCasing casing; bool hideSel = true;
        public RepositoryItemTextEdit() { Mask = new Mask.MaskProperties(); MaskSettings = new Mask.MaskSettings(Mask); }
        public override string EditorTypeName => "TextEdit";
        public Mask.MaskProperties Mask { get; }
        public Mask.MaskSettings MaskSettings { get; }
        public string NullValuePrompt { get => nullPrompt; set { nullPrompt = value ?? ""; OnPropertiesChanged(); } }
        public bool NullValuePromptShowForEmptyValue { get; set; }
        public bool ShowNullValuePromptWhenFocused { get; set; }
        public char PasswordChar { get => pwd; set { pwd = value; OnPropertiesChanged(); } }
        public bool UseSystemPasswordChar { get => usePwd; set { usePwd = value; OnPropertiesChanged(); } }
        public int MaxLength { get => maxLength; set { maxLength = value; OnPropertiesChanged(); } }
        public CharacterCasing CharacterCasing { get => casing; set { casing = value; OnPropertiesChanged(); } }
        /// <summary>The number format used when the value is exported to a workbook.</summary>
        public string XlsxFormatString { get; set; }
        public bool HideSelection { get => hideSel; set { hideSel = value; OnPropertiesChanged(); } }
        public bool ValidateOnEnterKey { get; set; }
        public DefaultBoolean AllowNullInput { get; set; }
        public TextEditAutoCompleteMode AutoCompleteMode { get; set; }
        public override void Assign(RepositoryItem item)
        {
            base.Assign(item);
            if (item is RepositoryItemTextEdit t)
            {
                Mask.MaskType = t.Mask.MaskType; Mask.EditMask = t.Mask.EditMask; Mask.UseMaskAsDisplayFormat = t.Mask.UseMaskAsDisplayFormat;
                nullPrompt = t.nullPrompt; pwd = t.pwd; usePwd = t.usePwd; maxLength = t.maxLength; casing = t.casing; hideSel = t.hideSel;
            }
        }
        public override string GetDisplayText(FormatInfo format, object editValue)
        {
            if (Mask.UseMaskAsDisplayFormat && Mask.MaskType == XtraEditors.Mask.MaskType.Numeric && !string.IsNullOrEmpty(Mask.EditMask) && editValue is IFormattable f && !(editValue is string))
                return base.GetDisplayText(new FormatInfo { FormatType = FormatType.Numeric, FormatString = Mask.EditMask }, editValue);
            return base.GetDisplayText(format, editValue);
        }
    }

    public class RepositoryItemButtonEdit : RepositoryItemTextEdit
    {
        TextEditStyles style;
        public RepositoryItemButtonEdit()
        {
            Buttons.CollectionChanged += (s, e) => OnPropertiesChanged();
            Buttons.Add(new EditorButton(DefaultButtonKind));
            // A designer lists every button itself: its first Add during BeginInit/EndInit replaces the default one.
            Buttons.DefaultPending = () => IsInitializing;
        }
        protected virtual ButtonPredefines DefaultButtonKind => ButtonPredefines.Ellipsis;
        public override string EditorTypeName => "ButtonEdit";
        public EditorButtonCollection Buttons { get; } = new EditorButtonCollection();
        public TextEditStyles TextEditStyle { get => style; set { style = value; OnPropertiesChanged(); } }
        public BorderStyles ButtonsStyle { get; set; }
        public bool ButtonsBorderVisible { get; set; } = true;
        public event ButtonPressedEventHandler ButtonClick;
        public event ButtonPressedEventHandler ButtonPressed;
        internal void RaiseButtonClick(object sender, EditorButton b) => ButtonClick?.Invoke(sender, new ButtonPressedEventArgs(b));
        internal void RaiseButtonPressed(object sender, EditorButton b) => ButtonPressed?.Invoke(sender, new ButtonPressedEventArgs(b));
        public override void Assign(RepositoryItem item)
        {
            base.Assign(item);
            if (item is RepositoryItemButtonEdit b)
            {
                style = b.style; Buttons.Clear(); Buttons.AddRange(b.Buttons.ToArray());
                ButtonClick += (s, e) => b.ButtonClick?.Invoke(s, e);
                ButtonPressed += (s, e) => b.ButtonPressed?.Invoke(s, e);
            }
        }
    }

    public class RepositoryItemPopupBase : RepositoryItemButtonEdit
    {
        protected override ButtonPredefines DefaultButtonKind => ButtonPredefines.Combo;
        public override string EditorTypeName => "PopupBaseEdit";
        public bool PopupSizeable { get; set; } = true;
        public bool ShowPopupCloseButton { get; set; } = true;
        public bool ShowPopupShadow { get; set; } = true;
        public Size PopupFormSize { get; set; }
        public Size PopupFormMinSize { get; set; }
        public PopupBorderStyles PopupBorderStyle { get; set; }
        public ShowDropDown ShowDropDown { get; set; }
        public bool CloseOnOuterMouseClick { get; set; } = true;
        public bool CloseOnLostFocus { get; set; } = true;
        public bool SuppressMouseEventOnOuterMouseClick { get; set; }
        public ResizeMode PopupResizeMode { get; set; }
        public DefaultBoolean AllowDropDownWhenReadOnly { get; set; }
        public AppearanceObject AppearanceDropDown { get; } = new AppearanceObject();
        public event CancelEventHandler QueryPopUp;
        public event EventHandler Popup;
        public event CancelEventHandler QueryCloseUp;
        public event CloseUpEventHandler CloseUp;
        public event ClosedEventHandler Closed;
        internal void RaiseQueryPopUp(object s, CancelEventArgs e) => QueryPopUp?.Invoke(s, e);
        internal void RaisePopup(object s) => Popup?.Invoke(s, EventArgs.Empty);
        internal void RaiseQueryCloseUp(object s, CancelEventArgs e) => QueryCloseUp?.Invoke(s, e);
        internal void RaiseCloseUp(object s, CloseUpEventArgs e) => CloseUp?.Invoke(s, e);
        internal void RaiseClosed(object s, ClosedEventArgs e) => Closed?.Invoke(s, e);
        public override void Assign(RepositoryItem item)
        {
            base.Assign(item);
            if (item is RepositoryItemPopupBase p)
            {
                PopupSizeable = p.PopupSizeable; ShowPopupCloseButton = p.ShowPopupCloseButton; PopupFormSize = p.PopupFormSize; PopupFormMinSize = p.PopupFormMinSize;
                QueryPopUp += (s, e) => p.QueryPopUp?.Invoke(s, e); Popup += (s, e) => p.Popup?.Invoke(s, e);
                CloseUp += (s, e) => p.CloseUp?.Invoke(s, e); Closed += (s, e) => p.Closed?.Invoke(s, e);
            }
        }
    }

    public class RepositoryItemComboBox : RepositoryItemPopupBase
    {
        bool autoComplete = true;
        public RepositoryItemComboBox() { Items.CollectionChanged += (s, e) => OnPropertiesChanged(); }
        public override string EditorTypeName => "ComboBoxEdit";
        ComboBoxItemCollection items;
        protected virtual ComboBoxItemCollection CreateItemCollection() => new ComboBoxItemCollection();
        public ComboBoxItemCollection Items => items ?? (items = CreateItemCollection());
        public bool AutoComplete { get => autoComplete; set => autoComplete = value; }
        public int DropDownRows { get; set; } = 7;
        public int DropDownItemHeight { get; set; }
        public bool Sorted { get; set; }
        public bool CycleOnDblClick { get; set; } = true;
        public bool ImmediatePopup { get; set; }
        public bool CaseSensitiveSearch { get; set; }
        public HighlightStyle HighlightedItemStyle { get; set; }
        public event EventHandler SelectedIndexChanged;
        public event EventHandler SelectedValueChanged;
        public event CustomItemDisplayTextEventHandler CustomItemDisplayText;
        public event ListBoxDrawItemEventHandler DrawItem;
        internal void RaiseSelectedIndexChanged(object s) { SelectedIndexChanged?.Invoke(s, EventArgs.Empty); SelectedValueChanged?.Invoke(s, EventArgs.Empty); }
        internal bool HasDrawItem => DrawItem != null;
        internal void RaiseDrawItem(object s, ListBoxDrawItemEventArgs e) => DrawItem?.Invoke(s, e);
        /// <summary>The text an item shows in the list (CustomItemDisplayText may change it).</summary>
        public string GetItemDisplayText(object item)
        {
            string t = Convert.ToString(item);
            if (CustomItemDisplayText != null) { var a = new CustomItemDisplayTextEventArgs(this, item, t); CustomItemDisplayText(OwnerEdit ?? (object)this, a); t = a.DisplayText; }
            return t;
        }
        public override void Assign(RepositoryItem item)
        {
            base.Assign(item);
            if (item is RepositoryItemComboBox c)
            {
                autoComplete = c.autoComplete; DropDownRows = c.DropDownRows; Items.BeginUpdate(); Items.Clear(); foreach (var i in c.Items) Items.Add(i); Items.EndUpdate();
                SelectedIndexChanged += (s, e) => c.SelectedIndexChanged?.Invoke(s, e);
                if (c.CustomItemDisplayText != null) CustomItemDisplayText += c.CustomItemDisplayText;
            }
        }
    }

    public class RepositoryItemImageComboBox : RepositoryItemComboBox
    {
        public override string EditorTypeName => "ImageComboBoxEdit";
        protected override ComboBoxItemCollection CreateItemCollection() => new ImageComboBoxItemCollection();
        public new ImageComboBoxItemCollection Items => (ImageComboBoxItemCollection)base.Items;
        public object SmallImages { get; set; }
        public object LargeImages { get; set; }
        public override string GetDisplayText(FormatInfo format, object editValue)
        {
            var i = Items.GetItem(editValue);
            return i != null ? i.Description : base.GetDisplayText(format, editValue);
        }
    }

    public class LookUpColumnInfo
    {
        public LookUpColumnInfo() { }
        public LookUpColumnInfo(string fieldName) { FieldName = fieldName; Caption = fieldName; }
        public LookUpColumnInfo(string fieldName, string caption) : this(fieldName) { Caption = caption; }
        public LookUpColumnInfo(string fieldName, string caption, int width) : this(fieldName, caption) { Width = width; }
        public string FieldName { get; set; }
        public string Caption { get; set; }
        public int Width { get; set; } = 20;
        public bool Visible { get; set; } = true;
        public FormatType FormatType { get; set; }
        public string FormatString { get; set; }
    }
    public class LookUpColumnInfoCollection : List<LookUpColumnInfo>
    {
        public void AddRange(LookUpColumnInfo[] cols) => base.AddRange(cols);
        public LookUpColumnInfo this[string fieldName] { get { foreach (var c in this) if (c.FieldName == fieldName) return c; return null; } }
    }

    /// <summary>Settings of a lookup editor: a data source whose rows the popup lists.</summary>
    public class RepositoryItemLookUpEdit : RepositoryItemPopupBase
    {
        /// <summary>
        /// This stub does not override Assign, so Clone and CreateEditor copy none of DataSource,
        /// DisplayMember, ValueMember or Columns; the DevExpress lookup settings copy them in
        /// Assign.
        /// </summary>
        object dataSource;
        public override string EditorTypeName => "LookUpEdit";
        public object DataSource { get => dataSource; set { dataSource = value; OnPropertiesChanged(); } }
        public string DisplayMember { get; set; } = "";
        public string ValueMember { get; set; } = "";
        public LookUpColumnInfoCollection Columns { get; } = new LookUpColumnInfoCollection();
        public BestFitMode BestFitMode { get; set; }
        public int BestFitRowCount { get; set; }
        public SearchMode SearchMode { get; set; }
        public PopupFilterMode PopupFilterMode { get; set; }
        /// <summary>Reads the data source now (the list is otherwise read when it is needed).</summary>
        public void ForceInitialize() { var n = Rows.Count; OnPropertiesChanged(); }
        public int AutoSearchColumnIndex { get; set; }
        public int DropDownRows { get; set; } = 7;
        public bool ShowHeader { get; set; } = true;
        public bool ShowFooter { get; set; } = true;
        public event GetNotInListValueEventHandler GetNotInListValue;
        public event ProcessNewValueEventHandler ProcessNewValue;
        internal System.Collections.IList Rows
        {
            get
            {
                if (dataSource is System.Collections.IList l) return l;
                if (dataSource is IListSource s) return s.GetList();
                var r = new List<object>();
                if (dataSource is System.Collections.IEnumerable en) foreach (var o in en) r.Add(o);
                return r;
            }
        }
        static object Field(object row, string member)
        {
            if (row == null || string.IsNullOrEmpty(member)) return row;
            var p = TypeDescriptor.GetProperties(row)[member];
            return p == null ? row : p.GetValue(row);
        }
        public object GetDataSourceValue(string fieldName, int rowIndex) { var rows = Rows; return rowIndex < 0 || rowIndex >= rows.Count ? null : Field(rows[rowIndex], fieldName); }
        public object GetDataSourceRowByKeyValue(object keyValue) { foreach (var r in Rows) if (Equals(Field(r, ValueMember), keyValue)) return r; return null; }
        public object GetKeyValue(int rowIndex) => GetDataSourceValue(ValueMember, rowIndex);
        public string GetRowDisplayText(object row) => Convert.ToString(Field(row, DisplayMember));
        public object GetRowValue(object row) => Field(row, ValueMember);
        public override string GetDisplayText(FormatInfo format, object editValue)
        {
            var row = GetDataSourceRowByKeyValue(editValue);
            return row != null ? GetRowDisplayText(row) : base.GetDisplayText(format, editValue);
        }
    }

    public class RepositoryItemPopupContainerEdit : RepositoryItemPopupBase
    {
        public override string EditorTypeName => "PopupContainerEdit";
        public PopupContainerControl PopupControl { get; set; }
        public bool CloseOnLostFocusPopup { get; set; } = true;
        public event QueryResultValueEventHandler QueryResultValue;
        public event QueryDisplayTextEventHandler QueryDisplayText;
        internal object RaiseQueryResultValue(object s, object current) { if (QueryResultValue == null) return current; var a = new QueryResultValueEventArgs { Value = current }; QueryResultValue(s, a); return a.Value; }
        public override string GetDisplayText(FormatInfo format, object editValue)
        {
            string t = base.GetDisplayText(format, editValue);
            if (QueryDisplayText != null) { var a = new QueryDisplayTextEventArgs(editValue, t); QueryDisplayText(OwnerEdit ?? (object)this, a); t = a.DisplayText; }
            return t;
        }
        public override void Assign(RepositoryItem item) { base.Assign(item); if (item is RepositoryItemPopupContainerEdit p) PopupControl = p.PopupControl; }
    }

    /// <summary>Settings of a combo whose popup is a list of check boxes; the value is the checked values joined by SeparatorChar.</summary>
    public class RepositoryItemCheckedComboBoxEdit : RepositoryItemPopupContainerEdit
    {
        public RepositoryItemCheckedComboBoxEdit() { Items.CollectionChanged += (s, e) => OnPropertiesChanged(); }
        public override string EditorTypeName => "CheckedComboBoxEdit";
        public CheckedListBoxItemCollection Items { get; } = new CheckedListBoxItemCollection();
        public char SeparatorChar { get; set; } = ',';
        public bool SelectAllItemVisible { get; set; } = true;
        string selectAllCaption;
        /// <summary>The caption of the "select all" item (by default the active Localizer's string).</summary>
        public string SelectAllItemCaption { get => selectAllCaption ?? Localizer.Active.GetLocalizedString(StringId.CheckedListBoxSelectAll); set => selectAllCaption = value; }
        public bool AllowMultiSelect { get; set; }
        public object DataSource { get; set; }
        public string DisplayMember { get; set; } = "";
        public string ValueMember { get; set; } = "";
        public EditValueTypeCollection EditValueType { get; set; }
        public bool IncrementalSearch { get; set; }
        public int DropDownRows { get; set; } = 7;
        public bool ShowButtons { get; set; } = true;
        public bool ShowAllItemVisible { get => SelectAllItemVisible; set => SelectAllItemVisible = value; }
        public DefaultBoolean ShowToolTipForTrimmedText { get; set; }
        public PopupWidthMode PopupWidthMode { get; set; }
        public event ListBoxDrawItemEventHandler DrawListBoxItem;
        internal bool HasDrawListBoxItem => DrawListBoxItem != null;
        internal void RaiseDrawListBoxItem(object s, ListBoxDrawItemEventArgs e) => DrawListBoxItem?.Invoke(s, e);
        public IList<CheckedListBoxItem> GetCheckedItems() => Items.GetCheckedItems();
        /// <summary>The edit value for the checked items.</summary>
        public object GetCheckedItemsValue()
        {
            var vals = Items.GetCheckedValues();
            if (EditValueType == EditValueTypeCollection.List) return vals;
            var parts = new List<string>(); foreach (var v in vals) parts.Add(Convert.ToString(v));
            return string.Join(SeparatorChar + " ", parts);
        }
        /// <summary>Checks the items an edit value names.</summary>
        public void SetCheckedFromValue(object value)
        {
            var want = new List<object>();
            if (value is System.Collections.IList l) foreach (var o in l) want.Add(o);
            else if (value != null && !(value is DBNull)) foreach (var p in Convert.ToString(value).Split(SeparatorChar)) { var s = p.Trim(); if (s.Length > 0) want.Add(s); }
            foreach (CheckedListBoxItem i in Items)
            {
                bool c = false;
                foreach (var w in want) if (Equals(i.Value, w) || Convert.ToString(i.Value) == Convert.ToString(w)) { c = true; break; }
                i.Checked = c;
            }
        }
        public override string GetDisplayText(FormatInfo format, object editValue)
        {
            if (editValue is System.Collections.IList l && !(editValue is string))
            {
                var parts = new List<string>();
                foreach (var v in l) { var it = Items[v]; parts.Add(it != null ? it.ToString() : Convert.ToString(v)); }
                return string.Join(SeparatorChar + " ", parts);
            }
            return base.GetDisplayText(format, editValue);
        }
        public override void Assign(RepositoryItem item)
        {
            base.Assign(item);
            if (item is RepositoryItemCheckedComboBoxEdit c)
            {
                SeparatorChar = c.SeparatorChar; SelectAllItemVisible = c.SelectAllItemVisible; EditValueType = c.EditValueType;
                Items.BeginUpdate(); Items.Clear(); foreach (CheckedListBoxItem i in c.Items) Items.Add(new CheckedListBoxItem(i.Value, i.Description, i.CheckState, i.Enabled)); Items.EndUpdate();
            }
        }
    }

    public class ColorDialogOptions
    {
        public bool AllowTransparency { get; set; } = true;
        public bool ShowArrows { get; set; } = true;
        public bool ShowMakeWebSafeButton { get; set; } = true;
        public bool ShowPreview { get; set; } = true;
        public bool ShowTabs { get; set; } = true;
    }

    public class RepositoryItemColorEdit : RepositoryItemPopupBase
    {
        /// <summary>
        /// This stub does not override Assign, so AutomaticColor, CustomColors and the Show flags
        /// are not copied by Clone or CreateEditor, unlike the DevExpress class, which copies its
        /// own settings in Assign.
        /// </summary>
        Color automatic = Color.Black;
        public override string EditorTypeName => "ColorEdit";
        public Color AutomaticColor { get => automatic; set { automatic = value; OnPropertiesChanged(); } }
        public string AutomaticColorButtonCaption { get; set; } = "Automatic";
        public bool ShowWebColors { get; set; } = true;
        public bool ShowSystemColors { get; set; } = true;
        public bool ShowCustomColors { get; set; } = true;
        public bool ShowColorDialog { get; set; } = true;
        public bool StoreCustomColors { get; set; }
        public HorzAlignment ColorAlignment { get; set; }
        public Color[] CustomColors { get; set; } = new Color[0];
        public override string GetDisplayText(FormatInfo format, object editValue)
        {
            if (editValue is Color c) return c.IsEmpty ? "" : c.IsNamedColor ? c.Name : c.R + ", " + c.G + ", " + c.B;
            return base.GetDisplayText(format, editValue);
        }
    }
    public class RepositoryItemColorPickEdit : RepositoryItemColorEdit
    {
        public override string EditorTypeName => "ColorPickEdit";
        public ColorDialogOptions ColorDialogOptions { get; } = new ColorDialogOptions();
        public bool ShowMoreColorsButton { get; set; } = true;
        public bool ShowAutomaticColor { get; set; } = true;
        public event ColorPickDialogShowingEventHandler ColorPickDialogShowing;
        internal void RaiseColorPickDialogShowing(Form f) => ColorPickDialogShowing?.Invoke(this, new ColorPickDialogShowingEventArgs(f));
    }

    public class RepositoryItemSpinEdit : RepositoryItemButtonEdit
    {
        decimal min, max, inc = 1; bool isFloat = true;
        protected override ButtonPredefines DefaultButtonKind => ButtonPredefines.SpinUp;
        public RepositoryItemSpinEdit() { var f = Buttons.DefaultPending; Buttons.DefaultPending = null; Buttons[0].Kind = ButtonPredefines.SpinUp; Buttons.Add(new EditorButton(ButtonPredefines.SpinDown)); Buttons.DefaultPending = f; }
        public override string EditorTypeName => "SpinEdit";
        public decimal MinValue { get => min; set { min = value; OnPropertiesChanged(); } }
        public decimal MaxValue { get => max; set { max = value; OnPropertiesChanged(); } }
        public decimal Increment { get => inc; set => inc = value; }
        public bool IsFloatValue { get => isFloat; set => isFloat = value; }
        public bool AllowNullInput { get; set; }
        public SpinStyles SpinStyle { get; set; }
        /// <summary>Keeps a value within MinValue..MaxValue (no limits when both are 0).</summary>
        public decimal Clamp(decimal v)
        {
            if (min == 0 && max == 0) return isFloat ? v : decimal.Truncate(v);
            if (v < min) v = min; if (v > max) v = max;
            return isFloat ? v : decimal.Truncate(v);
        }
        public override void Assign(RepositoryItem item) { base.Assign(item); if (item is RepositoryItemSpinEdit s) { min = s.min; max = s.max; inc = s.inc; isFloat = s.isFloat; } }
    }
    public enum SpinStyles { Vertical, Horizontal }

    public class RepositoryItemMemoEdit : RepositoryItemTextEdit
    {
        public override string EditorTypeName => "MemoEdit";
        public ScrollBars ScrollBars { get; set; } = ScrollBars.Vertical;
        public bool WordWrap { get; set; } = true;
        public bool AcceptsReturn { get; set; } = true;
        public bool AcceptsTab { get; set; }
        public int LinesCount { get; set; }
        public override void Assign(RepositoryItem item) { base.Assign(item); if (item is RepositoryItemMemoEdit m) { ScrollBars = m.ScrollBars; WordWrap = m.WordWrap; AcceptsReturn = m.AcceptsReturn; AcceptsTab = m.AcceptsTab; } }
    }

    public class CheckBoxOptions
    {
        readonly RepositoryItemCheckEdit owner;
        CheckBoxStyle style;
        internal CheckBoxOptions(RepositoryItemCheckEdit o) { owner = o; }
        public CheckBoxStyle Style { get => style; set { style = value; owner.OnPropertiesChanged(); } }
        public Color SvgColorChecked { get; set; }
        public Color SvgColorUnchecked { get; set; }
        public Color SvgColorGrayed { get; set; }
        public int SvgImageSize { get; set; }
    }

    public class RepositoryItemCheckEdit : RepositoryItem
    {
        string caption = "Check"; CheckStyles checkStyle; int radioGroupIndex = -1; bool autoWidth;
        public RepositoryItemCheckEdit() { CheckBoxOptions = new CheckBoxOptions(this); }
        public override string EditorTypeName => "CheckEdit";
        public string Caption { get => caption; set { caption = value ?? ""; OnPropertiesChanged(); } }
        public CheckStyles CheckStyle { get => checkStyle; set { checkStyle = value; OnPropertiesChanged(); } }
        public CheckBoxOptions CheckBoxOptions { get; }
        public int RadioGroupIndex { get => radioGroupIndex; set => radioGroupIndex = value; }
        public bool AutoWidth { get => autoWidth; set { autoWidth = value; OnPropertiesChanged(); } }
        public bool AllowGrayed { get; set; }
        public bool UseCaption { get; set; } = true;
        public bool FullFocusRect { get; set; }
        public HorzAlignment GlyphAlignment { get; set; }
        public VertAlignment GlyphVerticalAlignment { get; set; }
        public object ValueChecked { get; set; } = true;
        public object ValueUnchecked { get; set; } = false;
        public object ValueGrayed { get; set; }
        public StyleIndeterminate NullStyle { get; set; }
        public bool IsRadio => checkStyle == CheckStyles.Radio || CheckBoxOptions.Style == CheckBoxStyle.Radio || CheckBoxOptions.Style == CheckBoxStyle.RadioButton
            || CheckBoxOptions.Style == CheckBoxStyle.SvgRadio1 || CheckBoxOptions.Style == CheckBoxStyle.SvgRadioButton1;
        public event EventHandler CheckedChanged;
        public event EventHandler CheckStateChanged;
        internal void RaiseCheckedChanged(object s) { CheckedChanged?.Invoke(s, EventArgs.Empty); CheckStateChanged?.Invoke(s, EventArgs.Empty); }
        public CheckState GetCheckState(object value)
        {
            if (Equals(value, ValueChecked)) return CheckState.Checked;
            if (Equals(value, ValueUnchecked)) return CheckState.Unchecked;
            if (value is bool b) return b ? CheckState.Checked : CheckState.Unchecked;
            return AllowGrayed ? CheckState.Indeterminate : CheckState.Unchecked;
        }
        public object GetValueByState(CheckState s) => s == CheckState.Checked ? ValueChecked : s == CheckState.Unchecked ? ValueUnchecked : ValueGrayed;
        public override void Assign(RepositoryItem item)
        {
            base.Assign(item);
            if (item is RepositoryItemCheckEdit c)
            {
                caption = c.caption; checkStyle = c.checkStyle; CheckBoxOptions.Style = c.CheckBoxOptions.Style; radioGroupIndex = c.radioGroupIndex; AllowGrayed = c.AllowGrayed;
                ValueChecked = c.ValueChecked; ValueUnchecked = c.ValueUnchecked; ValueGrayed = c.ValueGrayed;
                CheckedChanged += (s, e) => c.CheckedChanged?.Invoke(s, e);
            }
        }
    }
    public enum StyleIndeterminate { Grayed, Unchecked, Inactive }

    public class RepositoryItemRadioGroup : RepositoryItem
    {
        int columns, indent; RadioGroupItemsLayout layout;
        public RepositoryItemRadioGroup() { Items.CollectionChanged += (s, e) => OnPropertiesChanged(); }
        public override string EditorTypeName => "RadioGroup";
        public RadioGroupItemCollection Items { get; } = new RadioGroupItemCollection();
        public int Columns { get => columns; set { columns = value; OnPropertiesChanged(); } }
        public int ColumnIndent { get => indent; set { indent = value; OnPropertiesChanged(); } }
        public RadioGroupItemsLayout ItemsLayout { get => layout; set { layout = value; OnPropertiesChanged(); } }
        public RadioItemHorzAlignment ItemHorzAlignment { get; set; }
        RadioItemVertAlignment vert;
        public RadioItemVertAlignment ItemVertAlignment { get => vert; set { vert = value; OnPropertiesChanged(); } }
        public bool EnableFocusRect { get; set; }
        System.Windows.Forms.Padding padding;
        /// <summary>Space between the editor's border and its items.</summary>
        public System.Windows.Forms.Padding Padding { get => padding; set { padding = value; OnPropertiesChanged(); } }
        public HorzAlignment GlyphAlignment { get; set; }
        public event EventHandler SelectedIndexChanged;
        internal void RaiseSelectedIndexChanged(object s) => SelectedIndexChanged?.Invoke(s, EventArgs.Empty);
        public override string GetDisplayText(FormatInfo format, object editValue)
        {
            int i = Items.GetItemIndexByValue(editValue);
            return i >= 0 ? Items[i].Description : base.GetDisplayText(format, editValue);
        }
        public override void Assign(RepositoryItem item)
        {
            base.Assign(item);
            if (item is RepositoryItemRadioGroup r) { columns = r.columns; Items.BeginUpdate(); Items.Clear(); foreach (RadioGroupItem i in r.Items) Items.Add(new RadioGroupItem(i.Value, i.Description, i.Enabled, i.Tag)); Items.EndUpdate(); }
        }
    }

    public class RepositoryItemPictureEdit : RepositoryItem
    {
        /// <summary>
        /// This stub does not override Assign, so SizeMode, PictureAlignment and the other picture
        /// settings stay at their defaults in a Clone or in an editor from CreateEditor; the
        /// DevExpress class copies them in Assign.
        /// </summary>
        PictureSizeMode sizeMode;
        public override string EditorTypeName => "PictureEdit";
        public PictureSizeMode SizeMode { get => sizeMode; set { sizeMode = value; OnPropertiesChanged(); } }
        public ContentAlignment PictureAlignment { get; set; } = ContentAlignment.MiddleCenter;
        public System.Drawing.Drawing2D.InterpolationMode PictureInterpolationMode { get; set; }
        public CameraMenuItemVisibility ShowCameraMenuItem { get; set; }
        public bool ShowMenu { get; set; } = true;
        public Size SvgImageSize { get; set; }
        public Image ErrorImage { get; set; }
        public Image InitialImage { get; set; }
        public bool ShowZoomSubMenu { get; set; }
        public bool ShowScrollBars { get; set; }
        public int ZoomPercent { get; set; } = 100;
    }

    public class RepositoryItemProgressBar : RepositoryItem
    {
        /// <summary>
        /// This stub does not override Assign, so Minimum, Maximum, Step and PercentView are not
        /// copied by Clone or CreateEditor, unlike the DevExpress class, which copies them in
        /// Assign.
        /// </summary>
        int min, max = 100, step = 10;
        public override string EditorTypeName => "ProgressBarControl";
        public int Minimum { get => min; set { min = value; OnPropertiesChanged(); } }
        public int Maximum { get => max; set { max = value; OnPropertiesChanged(); } }
        public int Step { get => step; set => step = value; }
        public bool PercentView { get; set; } = true;
        public bool ShowTitle { get; set; }
        public ProgressViewStyle ProgressViewStyle { get; set; }
        public Color StartColor { get; set; }
        public Color EndColor { get; set; }
        public bool FlowAnimationEnabled { get; set; }
        public ProgressKind ProgressKind { get; set; }
        public override string GetDisplayText(FormatInfo format, object editValue)
        {
            if (!PercentView) return base.GetDisplayText(format, editValue);
            double v = editValue == null ? 0 : Convert.ToDouble(editValue);
            return RaiseCustomDisplayText(editValue, max == min ? "0%" : Math.Round(100.0 * (v - min) / (max - min)) + "%");
        }
    }
    public enum ProgressKind { Horizontal, Vertical }

    public class RepositoryItemCollection : List<RepositoryItem>
    {
        public void AddRange(RepositoryItem[] items) => base.AddRange(items);
        public RepositoryItem this[string name] { get { foreach (var r in this) if (r.Name == name) return r; return null; } }
    }

    /// <summary>A component that holds repository items shared by grids and editors.</summary>
    public class PersistentRepository : Component
    {
        public PersistentRepository() { }
        public PersistentRepository(IContainer c) { c?.Add(this); }
        public RepositoryItemCollection Items { get; } = new RepositoryItemCollection();
    }
}
