/*
 * Loads, edits and persists three groups of SRA settings: which task columns a special copy
 * includes, the options of the SRA report preview, and the layout and grouping of the SRA task
 * table. The two settings classes with constructors read their values on construction, from
 * registry defaults or from built-in defaults. Edits stay in memory until an explicit save. Values
 * are kept as pipe-separated column-name lists, as tagged parameters in a workbook defined name,
 * or as values under an Excel-backed store on the "ro_SRA_Main" sheet. When reading from a
 * workbook, the task table also takes its column order, frozen columns and outline grouping from
 * the "Model" sheet.
 */
using System;
using System.Linq;
using DevExpress.XtraPrinting.Drawing;
using System.Collections.Generic;
using Galvator.DT.Core;
using Galvator.DT.CoreUI;
using Galvator.DT.Reporting;
using Galvator.Risk.Main;
using Galvator.Risk.Schedule;
using Galvator.DT.ParseExcelFormula;
using Mo = Microsoft.Office.Interop;
using Galvator.DT.Native;
using Galvator.DT.XLUtil;
using System.Reflection;
using ReportSettings = Galvator.Risk.SRA.ReportSettings;
using ReportPagesToExportType = Galvator.Risk.SRA.ReportPagesToExportType;
using DevExpress.XtraGantt;

namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Holds one selected/unselected flag per column for the copy-special feature. The set of known
    /// columns is fixed by getDefaultSelectedTaskColumns; only those columns can ever be read as
    /// selected or changed.
    /// </summary>
    internal class CopySettings
    {
        private readonly string m_DefaultsRegistryPath;
        internal readonly SRAMain m_SRAMain;

        internal CopySettings(SRAMain p_SRAMain, bool p_UseInternalDefaults = false)
        {
            m_SRAMain = p_SRAMain;
            // Defaults are kept under the context's settings-defaults root plus REGISTRY_ROOT, so
            // ReadDefaults and SaveAsDefaults in this class use the same key as the constructor's
            // registry branch.
            m_DefaultsRegistryPath = m_SRAMain.Context.SettingDefaults[false] + REGISTRY_ROOT;
            PersistenceStore defStore;
            if (p_UseInternalDefaults)
            {
                defStore = new PersistenceStore(PersistenceStore.StorageLocation.InternalDefaults, null); // use the hard coded defaults
            }
            else
            {
                defStore = new PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath);
            }

            // Builds m_SelectedColumns from scratch, so every getter and setter below depends on
            // this call having run first.
            ReadProperties(defStore);
        }

        /// <summary>
        /// Neither skip flag is part of the persisted column string, so each keeps its value only
        /// for the lifetime of this instance.
        /// </summary>
        public bool SkipSummaryTasks
        {
            get;
            set;
        }

        public bool SkipMilestoneTasks
        {
            get;
            set;
        }

        internal const string REGISTRY_ROOT = @"\SRA\CopySpecialSettings";
        internal const string XLNAME_ROOT = "__SRA_CopySpecialSettings";
        internal const string SETTINGID_SELECTEDTASKCOLUMNS = "SelectedTaskColumns";

        #region public methods

        // This function is only for columns
        public bool getColumnSelected(TaskColumn p_TaskColumn)
        {
            // Custom columns are keyed by their CustomTaskColumnNames value and built-in ones by
            // ColumnNames, matching the two key kinds stored in m_SelectedColumns.
            if (p_TaskColumn is CustomTaskColumn)
            {
                return getColumnSelected(((CustomTaskColumn)p_TaskColumn).CustomTaskColumnName);
            }
            else
            {
                return getColumnSelected(p_TaskColumn.ColumnName);
            }
        }

        public bool getColumnSelected(CustomTaskColumnNames p_ColumnType)
        {
            return getColumnSelected<CustomTaskColumnNames>(p_ColumnType);
        }

        public bool getColumnSelected(ColumnNames p_ColumnType)
        {
            return getColumnSelected<ColumnNames>(p_ColumnType);
        }

        public void setColumnSelected(ColumnNames p_ColumnType, bool p_Value)
        {
            setColumnSelected<ColumnNames>(p_ColumnType, p_Value);
        }

        public void setColumnSelected(CustomTaskColumnNames p_ColumnType, bool p_Value)
        {
            setColumnSelected<CustomTaskColumnNames>(p_ColumnType, p_Value);
        }

        private bool getColumnSelected<T>(T p_ColumnType)
        {
            // A column outside the known default set is reported as not selected instead of
            // throwing.
            if (false == m_SelectedColumns.ContainsKey(p_ColumnType))
            {
                return false;
            }
            else
            {
                return m_SelectedColumns[p_ColumnType];
            }
        }

        private void setColumnSelected<T>(T p_ColumnType, bool p_Value)
        {
            // Unknown keys are ignored, so this can only change flags for columns created by
            // ReadProperties and cannot add new ones.
            if (m_SelectedColumns.ContainsKey(p_ColumnType))
            {
                m_SelectedColumns[p_ColumnType] = p_Value;
            }
        }


        /// <summary>
        /// Keys are boxed enum values of two different enum types. A ColumnNames key and a
        /// CustomTaskColumnNames key with the same underlying number are still distinct, because
        /// boxed enum equality also compares the type.
        /// </summary>
        private IDictionary<object, bool> m_SelectedColumns;
        #endregion


        #region private methods

        /// <summary>
        /// Replaces all current selections with the registry defaults and discards any unsaved
        /// in-memory changes.
        /// </summary>
        public void ReadDefaults()
        {
            var defaultStore = new PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath);
            ReadProperties(defaultStore);
        }

        public void SaveAsDefaults()
        {
            var defaultStore = new PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath);
            WriteProperties(defaultStore);
        }

        private string getPersistenceString(IDictionary<object, bool> p_SelectedColumns)
        {
            // Only selected entries are written, each followed by "|", and the trailing separator
            // is trimmed at the end. Selected columns named A and B give "A|B". An empty or
            // all-false dictionary gives "".
            string copySpecialSetting = "";

            foreach (KeyValuePair<object, bool> pair in p_SelectedColumns)
            {
                if (pair.Value == false)
                {
                    continue;
                }

                if (pair.Key is ColumnNames)
                {
                    ColumnNames colName = (ColumnNames)pair.Key;
                    copySpecialSetting += Utility.GetXLNameWithoutPrefix(colName) + "|";
                }
                else if (pair.Key is CustomTaskColumnNames)
                {
                    CustomTaskColumnNames colName = (CustomTaskColumnNames)pair.Key;
                    copySpecialSetting += Utility.GetXLNameWithoutPrefix(colName) + "|";
                }
            }

            return copySpecialSetting.Trim('|');
        }

        private void ReadProperties(PersistenceStore p_Store)
        {

            // The default selection, serialized with the same format, is the fallback when the
            // store has no value. With nothing stored, every known column therefore reads back as
            // selected.
            IDictionary<object, bool> defaultSelectedTaskColumns = getDefaultSelectedTaskColumns ();
            string defaultColumns = getPersistenceString(defaultSelectedTaskColumns);
            string selectedColumns = p_Store.ReadValue(SETTINGID_SELECTEDTASKCOLUMNS, null, defaultColumns);
            // A fresh dictionary is created on every read, so any flag not found in the stored
            // string ends up false, not left at an earlier value.
            m_SelectedColumns = new Dictionary<object, bool>();
            foreach (var pair in defaultSelectedTaskColumns)
            {

                if (pair.Key is ColumnNames)
                {
                    ColumnNames colName = (ColumnNames)pair.Key;
                    // Membership is tested with string Contains on the whole stored text, not on
                    // the split names.
                    m_SelectedColumns.Add(pair.Key, selectedColumns.Contains(Utility.GetXLNameWithoutPrefix(colName)));
                }
                else if (pair.Key is CustomTaskColumnNames)
                {
                    CustomTaskColumnNames colName = (CustomTaskColumnNames)pair.Key;
                    m_SelectedColumns.Add(pair.Key, selectedColumns.Contains(Utility.GetXLNameWithoutPrefix(colName)));
                }
            }

        }

        private void WriteProperties(PersistenceStore p_Store)
        {
            string copySpecialSetting = getPersistenceString(m_SelectedColumns);
            // Overwrites the single stored value with the current selection.
            p_Store.WriteValue(SETTINGID_SELECTEDTASKCOLUMNS, null, copySpecialSetting);
        }

        private IDictionary<object, bool> getDefaultSelectedTaskColumns()
        {
            // Every listed column starts selected; this list is also the complete set of columns
            // the class knows about.
            var result = new Dictionary<object, bool>()
            {
                {ColumnNames.Type, true},
                {CustomTaskColumnNames.Distribution, true},
                {CustomTaskColumnNames.Optimistic, true},
                {CustomTaskColumnNames.MostLikely, true},
                {CustomTaskColumnNames.Pessimistic, true},
                {CustomTaskColumnNames.Param1, true},
                {CustomTaskColumnNames.Param2, true},
                {CustomTaskColumnNames.Param3, true},
                {CustomTaskColumnNames.Param4, true},
                {CustomTaskColumnNames.Param5, true},
                {CustomTaskColumnNames.TruncationMin, true},
                {CustomTaskColumnNames.TruncationMax, true},
                {ColumnNames.TaskBaselineStart, true},
                {ColumnNames.TaskBaselineFinish, true},
            };
            return result;
        }

        #endregion
    }

    /// <summary>
    /// Manages settings for the SRA specific report preview dialog.
    /// </summary>
    internal class SRAReportPreviewPageSettings : ReportPreviewPageSettings
    {
        /// <summary>
        /// The custom date and page fields are tied to the two range-type fields through the
        /// property setters below.
        /// </summary>
        private int m_CustomEndPage;
        private int m_CustomStartPage;
        private ReportPagesToExportType m_PagesToExportType;
        private DateTime m_CustomFinishDate;
        private DateTime m_CustomStartDate;
        private ReportDateRangeType m_DateRangeType;
        private GanttTimescaleUnit m_DatesScale;

        public SRAReportPreviewPageSettings()
        {
        }

        /// <summary>
        /// Restores settings from the stored position in the workbook.
        /// </summary>
        /// <param name="p_AddinContext"> The current SRA main context. </param>
        /// <param name="p_DefaultTimeScale"> The default time scale. </param>
        public void RestoreStoredSettings(RiskContext p_AddinContext, GanttTimescaleUnit p_DefaultTimeScale)
        {
            // The base class restores its own part from the same string. The SRA-specific values
            // are then read by their tags, each with a fallback when the tag is missing.
            var serializedOptions = p_AddinContext.ExcelApplication.ActiveWorkbook.DefinedNameGetStringValue(this.internalRangeName, null);
            RestoreStoredSettings(serializedOptions, this);
            this.m_DatesScale = GetParameterFromString(serializedOptions, "DTS:", p_DefaultTimeScale);
            this.m_DateRangeType = GetParameterFromString(serializedOptions, "DRT:", ReportDateRangeType.EntireProject);
            // Dates are held as OLE Automation doubles; a missing value falls back to today.
            this.m_CustomStartDate = DateTime.FromOADate(GetParameterFromString(serializedOptions, "CSD:", DateTime.Today.ToOADate()));
            this.m_CustomFinishDate = DateTime.FromOADate(GetParameterFromString(serializedOptions, "CFD:", DateTime.Today.ToOADate()));
            this.m_PagesToExportType = GetParameterFromString(serializedOptions, "PTE:", ReportPagesToExportType.All);
            // -1 is the page value used when no custom page is set, both here and in the
            // PagesToExportType setter.
            this.m_CustomStartPage = GetParameterFromString(serializedOptions, "CSP:", -1);
            this.m_CustomEndPage = GetParameterFromString(serializedOptions, "CEP:", -1);
        }

        /// <summary>
        /// Stores settings in the workbook ready to be persisted on save.
        /// </summary>
        /// <param name="p_AddinContext"> The current SRA main context. </param>
        public void StoreSettings(RiskContext p_AddinContext)
        {
            // The base settings come first, then each SRA value is appended with its tag. The tags
            // must match the ones RestoreStoredSettings reads.
            string serialized = GenerateSerializedStringFromSettings(this);
            serialized += StringParameterFromValue((int)this.m_DatesScale, "DTS:");
            serialized += StringParameterFromValue((int)this.m_DateRangeType, "DRT:");
            serialized += StringParameterFromValue(this.m_CustomStartDate.ToOADate(), "CSD:");
            serialized += StringParameterFromValue(this.m_CustomFinishDate.ToOADate(), "CFD:");
            serialized += StringParameterFromValue((int)this.m_PagesToExportType, "PTE:");
            serialized += StringParameterFromValue(this.m_CustomStartPage, "CSP:");
            serialized += StringParameterFromValue(this.m_CustomEndPage, "CEP:");

            // Writes the string into the active workbook's defined name; it reaches disk only when
            // the workbook is saved.
            p_AddinContext.ExcelApplication.ActiveWorkbook.DefinedNameSetStringValue(
                this.internalRangeName, serialized, false);
        }

        /// <summary>
        /// Returns the internal range name to store the values in the workbook.
        /// </summary>
        public string internalRangeName
        {
            get
            {
                // The same fixed name is used for reading and writing, so both methods address one
                // defined name per workbook.
                return "_Galvator_ReportPreview_SRA_Settings";
            }
        }

        /// <summary>
        /// Gets or sets the user's preferred datescale level.
        /// </summary>
        public GanttTimescaleUnit DatesScale
        {
            get
            {
                return this.m_DatesScale;
            }

            set
            {
                this.m_DatesScale = value;
            }
        }

        /// <summary>
        /// Gets or sets the user's preferred date range type.
        /// </summary>
        public ReportDateRangeType DateRangeType
        {
            get
            {
                return this.m_DateRangeType;
            }

            set
            {
                this.m_DateRangeType = value;
                // Choosing the entire project clears both custom dates. Setting this after a
                // custom date therefore loses that date, while setting a date afterwards switches
                // the type back to CustomRange.
                if (this.m_DateRangeType == ReportDateRangeType.EntireProject)
                {
                    this.m_CustomStartDate = DateTime.MinValue;
                    this.m_CustomFinishDate = DateTime.MinValue;
                }
            }
        }

        /// <summary>
        /// Gets or sets the user's preferred custom start date.
        /// </summary>
        public DateTime CustomStartDate
        {
            get
            {
                return this.m_CustomStartDate;
            }

            set
            {
                this.m_CustomStartDate = value;
                // Assigning either custom date implies a custom range. RestoreStoredSettings sets
                // the fields directly, so a restore does not trigger this coupling.
                this.m_DateRangeType = ReportDateRangeType.CustomRange;
            }
        }

        /// <summary>
        /// Gets or sets the user's preferred custom finish date.
        /// </summary>
        public DateTime CustomFinishDate
        {
            get
            {
                return this.m_CustomFinishDate;
            }

            set
            {
                this.m_CustomFinishDate = value;
                this.m_DateRangeType = ReportDateRangeType.CustomRange;
            }
        }

        /// <summary>
        /// Gets or sets the user's preferred pages-to-export type.
        /// </summary>
        public ReportPagesToExportType PagesToExportType
        {
            get
            {
                return this.m_PagesToExportType;
            }

            set
            {
                this.m_PagesToExportType = value;
                // Exporting all pages resets both custom pages to -1. As with dates, the order of
                // assignments decides the final type.
                if (this.m_PagesToExportType == ReportPagesToExportType.All)
                {
                    this.m_CustomStartPage = -1;
                    this.m_CustomEndPage = -1;
                }
            }
        }

        /// <summary>
        /// Gets or sets the user's preferred custom start page.  If the pages-to-export type is not <see cref="ReportPagesToExportType.CustomRange"/> this
        /// value is ignored.
        /// </summary>
        public int CustomStartPage
        {
            get
            {
                return this.m_CustomStartPage;
            }

            set
            {
                this.m_CustomStartPage = value;
                // Assigning either custom page switches the export type to CustomRange.
                this.m_PagesToExportType = ReportPagesToExportType.CustomRange;
            }
        }

        /// <summary>
        /// Gets or sets the user's preferred custom end page.  If the pages-to-export type is not <see cref="ReportPagesToExportType.CustomRange"/> this
        /// value is ignored.
        /// </summary>
        public int CustomEndPage
        {
            get
            {
                return this.m_CustomEndPage;
            }

            set
            {
                this.m_CustomEndPage = value;
                this.m_PagesToExportType = ReportPagesToExportType.CustomRange;
            }
        }
    }

    /// <summary>
    /// Holds task-table layout: per-column visibility, fixed state and grouping, plus grouping
    /// options. These can be read from or saved to registry defaults, and read from or saved to a
    /// workbook.
    /// </summary>
    internal class TaskTableSettings
    {
        internal readonly SRAMain m_SRAMain;
        private readonly string m_DefaultsRegistryPath;
        internal const string REGISTRY_ROOT = @"\SRA\TaskTableSettings";
        internal const string XLNAME_ROOT = "__SRA_TaskTableSettings";
        internal const string SETTINGID_VISIBLECOLUMNS = "VisibleColumns";
        internal const string SETTINGID_FIXEDCOLUMNS = "FixedColumns";
        internal const string SETTINGID_GROUPCOLUMNS = "GroupColumns";
        internal const string SETTINGID_ENABLEROWGROUPING = "EnableRowGrouping";
        internal const string SETTINGID_ENABLECOLUMNGROUPING = "EnableColumnGrouping";
        internal const string SETTINGID_MAXROWGROUPLEVEL = "MaxRowGroupLevel";
        internal const bool DEFAULT_ENABLEROWGROUPING = false;
        internal const bool DEFAULT_ENABLECOLUMNGROUPING = true;
        /// <summary>
        /// Fallbacks used when the store has no value for a grouping setting.
        /// </summary>
        internal const int DEFAULT_MAXROWGROUPLEVEL = 3;

        internal TaskTableSettings(SRAMain p_SRAMain, bool p_UseInternalDefaults = false)
        {
            m_SRAMain = p_SRAMain;
            m_DefaultsRegistryPath = m_SRAMain.Context.SettingDefaults[false] + REGISTRY_ROOT;
            PersistenceStore defStore;
            if (p_UseInternalDefaults)
            {
                defStore = new PersistenceStore(PersistenceStore.StorageLocation.InternalDefaults, null); // use the hard coded defaults
            }
            else
            {
                defStore = new PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath);
            }

            ReadProperties(defStore);
        }


        /// <summary>
        /// Replaced by ReadProperties with an array built from the default task columns; the
        /// constructor always fills it.
        /// </summary>
        internal IEnumerable<TaskColumn> Columns { get; set; }

        internal Boolean EnableRowGrouping { get; set; }

        internal Boolean EnableColumnGrouping { get; set; }

        internal int MaxRowGroupLevel { get; set; }



        public void HideUnsupportedColumns(ScheduleType p_ScheduleType)
        {
            // Only hides columns and never shows any, so calling it twice for different schedule
            // types leaves the union of both hidden.
            foreach (var tcol in Columns)
            {
                if (tcol.Visible && Utility.IsColumnUnsupportedByScheduleType(p_ScheduleType, tcol.ColumnName))
                {
                    tcol.Visible = false;
                }

            }

        }

        /// <summary>
        /// Reloads from the registry and replaces Columns, discarding any in-memory layout changes.
        /// </summary>
        public void ReadDefaults()
        {
            var defaultStore = new PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath);
            ReadProperties(defaultStore);
        }

        public void SaveAsDefaults()
        {
            var defaultStore = new PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath);
            WriteProperties(defaultStore);
        }

        public void SaveToWorkbook(Mo.Excel.Workbook p_Workbook)
        {
            // The operation state is switched to SettingsUpdate for the duration of the write and
            // put back in finally, even when an exception is thrown.
            var initialState = m_SRAMain.OperationState;
            m_SRAMain.OperationState = OperationState.SettingsUpdate;
            InterfaceState xlState = null;
            try
            {
                // Excel interface state is captured before the sheet is touched and is restored in
                // finally only if capture succeeded.
                xlState = XLApplication.SetInterfaceState(p_Workbook.Application);
                var wss = Utility.GetSRASheetByName(p_Workbook, "ro_SRA_Main");
                if (wss == null)
                {
                    throw new PalDisplayableException("Serialization worksheet was not found in the active workbook.");
                }
                else
                {
                    // Settings go under XLNAME_ROOT on the "ro_SRA_Main" sheet. With this store
                    // type, WriteProperties skips the column lists.
                    var persistenceStore = new AddinPersistenceStore(m_SRAMain.Context, wss, XLNAME_ROOT);
                    WriteProperties(persistenceStore);
                }
            }
            catch (Exception)
            {
                // Rethrows unchanged; the finally block still runs first.
                throw;
            }
            finally
            {
                if (xlState != null)
                {
                    xlState.Restore(p_Workbook.Application, false);
                }
                m_SRAMain.OperationState = initialState;
            }
        }

        public void SaveToWorkbook()
        {
            SaveToWorkbook(m_SRAMain.Context.ExcelApplication.ActiveWorkbook);
        }

        public void ReadFromWorkbook(Mo.Excel.Workbook p_Workbook)
        {
            // A workbook without the serialization sheet cannot be read and raises a displayable
            // error.
            Mo.Excel.Worksheet wss = Utility.GetSRASheetByName(p_Workbook, "ro_SRA_Main");
            if (wss == null)
            {
                throw new PalDisplayableException("Serialization worksheet was not found in the active workbook.");
            }
            var persistenceStore = new AddinPersistenceStore(m_SRAMain.Context, wss, XLNAME_ROOT);
            // Passing the workbook makes ReadProperties also take the column layout from the
            // "Model" sheet.
            ReadProperties(persistenceStore, p_Workbook);
        }

        public void ReadFromWorkbook()
        {
            ReadFromWorkbook(m_SRAMain.Context.ExcelApplication.ActiveWorkbook);
        }

        private void ReadProperties(PersistenceStore p_Store, Mo.Excel.Workbook p_Workbook = null)
        {
            // The three grouping values are read independently, each with its own default.
            EnableRowGrouping = p_Store.ReadValue(SETTINGID_ENABLEROWGROUPING, null, DEFAULT_ENABLEROWGROUPING);
            EnableColumnGrouping = p_Store.ReadValue(SETTINGID_ENABLECOLUMNGROUPING, null, DEFAULT_ENABLECOLUMNGROUPING);
            MaxRowGroupLevel = p_Store.ReadValue(SETTINGID_MAXROWGROUPLEVEL, null, DEFAULT_MAXROWGROUPLEVEL);

            // The default task columns, serialized through GetPersistenceString, act as the
            // fallback strings when the store holds no column lists.
            List<TaskColumn> taskCols = new List<TaskColumn>(Utility.GetDefaultTaskColumns(m_SRAMain.Context));
            string visibleCols = null, fixedCols = null, groupCols = null;
            GetPersistenceString(taskCols, ref visibleCols, ref fixedCols, ref groupCols);

            visibleCols = p_Store.ReadValue(SETTINGID_VISIBLECOLUMNS, null, visibleCols);
            fixedCols = p_Store.ReadValue(SETTINGID_FIXEDCOLUMNS, null, fixedCols);
            groupCols = p_Store.ReadValue(SETTINGID_GROUPCOLUMNS, null, groupCols);

            // Applies the three lists to taskCols, adding any missing task columns and moving
            // visible ones to the front in stored order.
            SetPersistenceString(taskCols, visibleCols, fixedCols, groupCols);

            if (p_Workbook != null)
            {
                // A workbook read requires the "Model" sheet; without it an error is thrown before
                // Columns is replaced.
                var wsschedule = Utility.GetSRASheetByName(p_Workbook, "Model");
                if (wsschedule == null)
                {
                    throw new PalDisplayableException("Model worksheet was not found in the active workbook.");
                }


                int FrozenCols = 0;
                int FrozenRows = 0;
                // The frozen column count decides below which columns are marked fixed.
                wsschedule.GetFrozenPanes(ref FrozenRows, ref FrozenCols);

                // Iterates over a snapshot because the loop body swaps elements of taskCols.
                foreach (TaskColumn tc in taskCols.ToArray())
                {

                    Mo.Excel.Range r = tc.GetXLRange(wsschedule);
                    // On a workbook read, visibility comes from whether the column has a range on
                    // the sheet, overriding the stored visible list.
                    tc.Visible = r != null;

                    if (tc.Visible)
                    {

                        int tcIndex = taskCols.IndexOf(tc);
                        // Moves the column to the list position matching its sheet column by
                        // swapping with the element there. For example, a column at index 2 found
                        // in sheet column E gets offset 4: the element at index 4 moves to index 2
                        // and this column to index 4. The list must have at least r.Column
                        // entries.
                        int rColOffset = r.Column - 1;
                        taskCols[tcIndex] = taskCols[rColOffset];
                        taskCols[rColOffset] = tc;
                        // With FrozenCols 3, sheet columns A to C (offsets 0 to 2) are fixed.
                        tc.IsFixed = (rColOffset < FrozenCols);

                        // Excel's outline level 1 means ungrouped, so it maps to GroupLevel 0, and
                        // level 2 maps to 1.
                        tc.GroupLevel = (int)r.EntireColumn.OutlineLevel - 1;
                    }
                }

                // The schedule may be unavailable; header aliases are then left unchanged.
                SRASchedule sraSchedule = m_SRAMain.GetSRASchedule(p_Workbook, false, MethodBase.GetCurrentMethod().Name);

                if (sraSchedule != null)
                {
                    var availableFields = sraSchedule.Schedule.AvailableCustomFields.CustomFields;

                    if (availableFields != null)
                    {
                        foreach (var item in availableFields)
                        {
                            // Each custom field renames at most one column by matching
                            // ReferenceName. SingleOrDefault throws if two columns share that
                            // name.
                            TaskColumn match = taskCols.SingleOrDefault(x => x.ReferenceName == item.FieldName);
                            if (match != null)
                            {
                                match.HeaderName = item.Alias;
                            }
                        }
                    }
                }
            } // p_Workbook != null

            // Columns receives an array copy, so later edits to taskCols do not reach it.
            Columns = taskCols.ToArray();
        }

        private void WriteProperties(PersistenceStore p_Store)
        {

            // The grouping options are written to every store type.
            p_Store.WriteValue(SETTINGID_ENABLECOLUMNGROUPING, null, EnableColumnGrouping);
            p_Store.WriteValue(SETTINGID_ENABLEROWGROUPING, null, EnableRowGrouping);
            p_Store.WriteValue(SETTINGID_MAXROWGROUPLEVEL, null, MaxRowGroupLevel);

            // A workbook store receives no column lists, because a workbook read rebuilds the
            // layout from the "Model" sheet itself.
            if (p_Store is AddinPersistenceStore)
                return;

            string visibleCols = null, fixedCols = null, groupCols = null;
            GetPersistenceString(this.Columns, ref visibleCols, ref fixedCols, ref groupCols);
            p_Store.WriteValue(SETTINGID_VISIBLECOLUMNS, null, visibleCols);
            p_Store.WriteValue(SETTINGID_FIXEDCOLUMNS, null, fixedCols);
            p_Store.WriteValue(SETTINGID_GROUPCOLUMNS, null, groupCols);

        }

        private void GetPersistenceString(IEnumerable<TaskColumn> p_TaskCols, ref string p_VisibleColumns, ref string p_FixedColumns, ref string p_GroupColumns)
        {

            // Visible and fixed lists are reset here but the group list is not. It starts from the
            // caller's value (null in both callers), and null concatenated with "x|" gives "x|".
            // When no column is grouped, it therefore stays null.
            p_VisibleColumns = "";
            p_FixedColumns = "";

            foreach (TaskColumn taskCol in p_TaskCols)
            {
                if (taskCol.Visible)
                {
                    string colName = Utility.GetXLNameWithoutPrefix(taskCol);
                    // Each name is followed by "|" and the trailing separator is kept, so
                    // splitting leaves an empty last element.
                    p_VisibleColumns += String.Format("{0}|", colName);
                }

                if (taskCol.IsFixed)
                {

                    string colName = Utility.GetXLNameWithoutPrefix(taskCol);
                    p_FixedColumns += String.Format("{0}|", colName);

                }

                // Only membership is stored, so any GroupLevel above 0 reads back as 1.
                if (taskCol.GroupLevel > 0)
                {

                    string colName = Utility.GetXLNameWithoutPrefix(taskCol);
                    p_GroupColumns += String.Format("{0}|", colName);

                }
            }
        }

        private void SetPersistenceString(List<TaskColumn> p_TaskCols, string p_VisibleColumns, string p_FixedColumns, string p_GroupColumns)
        {
            // Null or empty lists become empty arrays, so a missing group list simply means no
            // grouped columns.
            var visibleCols = String.IsNullOrEmpty(p_VisibleColumns) ? new string[] { } : p_VisibleColumns.Split('|');
            var fixedCols = String.IsNullOrEmpty(p_FixedColumns) ? new string[] { } : p_FixedColumns.Split('|');
            var groupCols = String.IsNullOrEmpty(p_GroupColumns) ? new string[] { } : p_GroupColumns.Split('|');

            // Visits every ColumnNames value that is a task column, so the result always contains
            // each of them, whether or not it was in the list passed in.
            foreach (ColumnNames colName in Enum.GetValues(typeof(ColumnNames)))
            {
                if (Utility.IsTaskColumn(colName))
                {
                    // Reuses the existing column object when present, otherwise creates one.
                    // Membership below is exact name matching on the split arrays.
                    TaskColumn tc = p_TaskCols.SingleOrDefault(x => x.ColumnName == colName) ?? new TaskColumn(m_SRAMain.Context, colName);
                    var xlName = Utility.GetXLNameWithoutPrefix(tc);
                    tc.Visible = visibleCols.Contains(xlName);
                    tc.IsFixed = fixedCols.Contains(xlName);
                    tc.GroupLevel = groupCols.Contains(xlName) ? 1 : 0;

                    // Newly created columns are appended at the end, after the existing ones.
                    if (false == p_TaskCols.Contains(tc))
                    {
                        p_TaskCols.Add(tc);
                    }
                }
            }

            // Moves visible columns to the front in stored order. For example, list [A, B, C] with
            // visible "C|A|" becomes [C, A, B]. Unmatched names, including the trailing empty one,
            // do not advance insertIndex.
            int insertIndex = 0;
            foreach (var item in visibleCols)
            {
                TaskColumn tc = p_TaskCols.SingleOrDefault(x => Utility.GetXLNameWithoutPrefix(x) == item);
                if (tc != null)
                {
                    p_TaskCols.Remove(tc);
                    p_TaskCols.Insert(insertIndex, tc);
                    insertIndex++;
                }
            }
        }


    }


}
