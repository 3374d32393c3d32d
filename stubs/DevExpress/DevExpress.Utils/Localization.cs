// Stand-in for DevExpress DevExpress.Utils.Localization and the XtraEditors Localizer (replaceable UI strings).
using System;
using System.Collections.Generic;

namespace DevExpress.Utils.Localization
{
    /// <summary>A table of UI strings keyed by an enum; Active is the localizer in force for that enum.</summary>
    public abstract class XtraLocalizer<T> where T : struct
    {
        static XtraLocalizer<T> active;
        readonly Dictionary<T, string> table = new Dictionary<T, string>();
        protected XtraLocalizer() { PopulateStringTable(); }
        public static XtraLocalizer<T> ActiveLocalizer { get => active; set => active = value; }
        protected static XtraLocalizer<T> GetActive(Func<XtraLocalizer<T>> createDefault) => active ?? (active = createDefault());
        protected static void SetActive(XtraLocalizer<T> value) { active = value; }
        public virtual string Language => "English";
        protected abstract void PopulateStringTable();
        protected void AddString(T id, string text) { table[id] = text; }
        /// <summary>The string for the id (its name when the table has none).</summary>
        public virtual string GetLocalizedString(T id) => table.TryGetValue(id, out var s) ? s : id.ToString();
        public abstract XtraLocalizer<T> CreateResXLocalizer();
    }
}

namespace DevExpress.XtraEditors.Controls
{
    public enum StringId
    {
        TextEditMenuUndo, TextEditMenuCut, TextEditMenuCopy, TextEditMenuPaste, TextEditMenuDelete, TextEditMenuSelectAll,
        CheckedListBoxSelectAll, CheckedListBoxNone, ComboBoxSelectAllItemsMessage, ComboBoxNoneCheckedItemsMessage,
        PopupMenuCopy, PopupMenuExportTo, FF_ExceptionHandlingForm_Fix, ProcessErrorRowsCaption,
        ConfirmImportFromXlsCaption, ConfirmImportFromTxtCaption, ConfirmImportFromXmlCaption, WarningImportDataFormatCaption
    }

    /// <summary>The strings of the editors.</summary>
    public class Localizer : Utils.Localization.XtraLocalizer<StringId>
    {
        public static Localizer Active { get => (Localizer)GetActive(CreateDefaultLocalizer); set => SetActive(value); }
        public static Localizer CreateDefaultLocalizer() => new Localizer();
        /// <summary>
        /// Returns another built-in English table, unlike DevExpress, where this localizer reads
        /// its strings from resources, so translated resources are never used here.
        /// </summary>
        public override Utils.Localization.XtraLocalizer<StringId> CreateResXLocalizer() => new Localizer();
        protected override void PopulateStringTable()
        {
            AddString(StringId.TextEditMenuUndo, "&Undo"); AddString(StringId.TextEditMenuCut, "Cu&t"); AddString(StringId.TextEditMenuCopy, "&Copy");
            AddString(StringId.TextEditMenuPaste, "&Paste"); AddString(StringId.TextEditMenuDelete, "&Delete"); AddString(StringId.TextEditMenuSelectAll, "Select &All");
            AddString(StringId.CheckedListBoxSelectAll, "(Select All)"); AddString(StringId.CheckedListBoxNone, "(None)");
            AddString(StringId.ComboBoxSelectAllItemsMessage, "(All)"); AddString(StringId.ComboBoxNoneCheckedItemsMessage, "(None)");
            AddString(StringId.PopupMenuCopy, "Copy"); AddString(StringId.PopupMenuExportTo, "Export To");
            AddString(StringId.FF_ExceptionHandlingForm_Fix, "Fix"); AddString(StringId.ProcessErrorRowsCaption, "Process Error Rows");
            AddString(StringId.ConfirmImportFromXlsCaption, "Import from Excel"); AddString(StringId.ConfirmImportFromTxtCaption, "Import from Text");
            AddString(StringId.ConfirmImportFromXmlCaption, "Import from XML"); AddString(StringId.WarningImportDataFormatCaption, "Import Data Format");
        }
    }
}
