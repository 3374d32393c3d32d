/*
 * Holds four schedule options shown in a property grid, along with the audit, task table,
 * template, Gantt and report sub-settings it owns. It moves them between three stores: built-in
 * defaults, a registry path below the context's defaults root, and the workbook's ro_SRA_Main
 * sheet, keyed by XLNAME_ROOT. The constructor creates the sub-settings, then loads the options
 * from internal defaults or the registry. Workbook saves run with the operation state set to
 * SettingsUpdate and the Excel interface state changed, and both are restored afterwards. Reading
 * from a workbook also binds the model, template and statistics worksheets, rebuilding those
 * bindings when the workbook name changes.
 */
using System;
using System.ComponentModel;

using Excel = Microsoft.Office.Interop.Excel;

using Galvator.DT.Core;
using Galvator.DT.XLUtil;
using Galvator.Risk.Schedule;

namespace Galvator.Risk.SRA
{
    #region SRASettings Class
    public partial class SRASettings
    {
        #region Constants, Enums, and Constructors
        /// <summary>
        /// Built once from the context's defaults root plus REGISTRY_ROOT. SaveAsDefaults and
        /// ReadDefaults always use it, even when this object was built from internal defaults.
        /// </summary>
        private string m_DefaultsRegistryPath;

        /// <summary>
        /// Supplies the context and the operation state that SaveToWorkbook changes and then
        /// restores.
        /// </summary>
        internal readonly SRAMain m_SRAMain;
        internal const string REGISTRY_ROOT = @"\SRA\ScheduleSettings";

        internal const string XLNAME_ROOT = "__SRA_ScheduleSettings";
        /// <summary>
        /// Each key is used by both the registry store and the workbook store. Renaming a key means
        /// values written under the old name no longer match it.
        /// </summary>
        internal const string SETTINGID_USEPERCENTCOMPLETE = "UsePercentComplete";
        internal const string SETTINGID_CALCULATETASKCOST = "CalculateTaskCost";
        internal const string SETTINGID_CALCULATECRITICALPATH = "CalculateCriticalPath";
        internal const string SETTINGID_CHECKFORSCHEDULECHANGESONWORKBOOKOPEN = "CheckForScheduleChangesOnWorkbookOpen";
        /// <summary>
        /// Fallbacks passed to ReadValue next to each key; only the schedule-change check starts
        /// off.
        /// </summary>
        internal const bool SETTINGID_USEPERCENTCOMPLETE_DEFAULT = true;
        internal const bool SETTINGID_CALCULATETASKCOST_DEFAULT = true;
        internal const bool SETTINGID_CALCULATECRITICALPATH_DEFAULT = true;
        internal const bool SETTINGID_CHECKFORSCHEDULECHANGESONWORKBOOKOPEN_DEFAULT = false;

        /// <summary>
        /// p_UseInternalDefaults goes to every sub-settings constructor except GanttOptions, which
        /// takes only the main object. The four options are read last, after all sub-settings
        /// exist.
        /// </summary>
        public SRASettings(SRAMain p_SRAMain, bool p_UseInternalDefaults = false)
        {
            m_SRAMain = p_SRAMain;
            m_DefaultsRegistryPath = m_SRAMain.Context.SettingDefaults[false] + REGISTRY_ROOT;

            ScheduleAuditSettings = new ScheduleAuditSettings(m_SRAMain, p_UseInternalDefaults);
            TaskTemplateSettings = new TaskTemplateSettings(m_SRAMain, p_UseInternalDefaults);
            TaskTableSettings = new TaskTableSettings(m_SRAMain, p_UseInternalDefaults);
            ReportSettings = new ReportSettings(m_SRAMain, p_UseInternalDefaults);
            GanttChartOptions = new GanttOptions(m_SRAMain);

            // With internal defaults no registry path is needed; otherwise the store reads from
            // the path built above.
            PersistenceStore store = (p_UseInternalDefaults) ? new PersistenceStore(PersistenceStore.StorageLocation.InternalDefaults) :
                new PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath);

            ReadProperties(store);
        }
        #endregion


        #region Internal Properties
        /// <summary>
        /// Set only by ReadFromWorkbook. While it matches the workbook being read, the existing
        /// worksheet bindings are kept.
        /// </summary>
        internal string WorkbookName { get; private set; }							//workbook that caches our settings; DO NOT ALLOW USER TO BREAK NAME RELATIONSHIP
        internal TaskTemplateSettings TaskTemplateSettings { get; private set; }
        /// <summary>
        /// ReadFromWorkbook fills this from a name lookup and never creates the sheet.
        /// UpdateInternalWorksheet clears its cells.
        /// </summary>
        internal Excel.Worksheet TaskStatisticsWS { get; set; }
        internal TaskWorksheet TaskInternalWS { get; set; }
        internal TaskWorksheet TaskTemplateWS { get; set; }
        internal TaskTableSettings TaskTableSettings { get; private set; }
        internal ScheduleAuditSettings ScheduleAuditSettings { get; private set; }
        /// <summary>
        /// The internal worksheet build walks this list and gives each entry one sheet column, in
        /// list order.
        /// </summary>
        internal ColumnAttributeList ScheduleColumnList { get; set; }
        internal readonly GanttOptions GanttChartOptions;
        internal readonly ReportSettings ReportSettings;
        #endregion

        #region Public Properties
        // Field: UsePercentComplete
        private bool m_UsePercentComplete;

        [Category("Options"), DisplayName("Use Percent Complete as Primary Task Status Indicator")]
        [Description("When true, the percent complete task parameter will be considered when calculating a task's completion. When false, only the task actuals and task status values are considered. This option drives how to automatically calculate the task status.")]
        public bool UsePercentComplete
        {
            get {return m_UsePercentComplete;}
            set {m_UsePercentComplete = value;}
        }
        // Field: CalculateTaskCost
        private bool m_CalculateTaskCost;

        [Category("Options"), DisplayName("Calculate Task Cost")]
        [Description("When true, master templates will simulate the total path cost of a task (baseline cost, plus any risk event cost contingency, and cost risk driver modifications) for time series and critical path calculations. This influences the results found on the Schedule Statistics and Gantt Chart Options sheets. Changes to this option require a Rebuild.")]
        public bool CalculateTaskCost
        {
            get { return m_CalculateTaskCost; }
            set
            {
                // No other option is touched here, so turning this off leaves
                // CalculateCriticalPath as it was.
                m_CalculateTaskCost = value;
            }
        }
        // Field: CalculateCriticalPath
        private bool m_CalculateCriticalPath;

        [Category("Options"), DisplayName("Calculate Critical Path at Every Iteration")]
        [Description("When true, each model trial will dynamically determine the critical path through the task tree. When false, no critical path calculations are done. The task critical path probabilities will be unavailable. Changes to this option require a Rebuild. REQUIRES CALCULATE TASK COST SETTING ALSO BE TRUE.")]
        public bool CalculateCriticalPath
        {
            get { return m_CalculateCriticalPath; }
            // The setter does not look at CalculateTaskCost; the dependency stated in the
            // description is left to callers.
            set { m_CalculateCriticalPath = value; }
        }

        // Field: CheckForScheduleChangesOnWorkbookOpen
        private bool m_CheckForScheduleChangesOnWorkbookOpen;

        [Category("Options"), DisplayName("Check for Schedule Updates on Workbook Open")]
        [Description("When true, SRA checks to see if the schedule has changed on workbook opening and sequencing and emits a warning if it has. Performance can be impacted by leaving this setting on during workbook open and save operations, especially with large schedules.")]
        public bool CheckForScheduleChangesOnWorkbookOpen
        {
            get { return m_CheckForScheduleChangesOnWorkbookOpen; }
            set { m_CheckForScheduleChangesOnWorkbookOpen = value; }
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// Writes this object's four options first, then the audit and task table settings every
        /// time. Template and report settings are written only when flagged. Gantt chart options
        /// have no part in registry defaults.
        /// </summary>
        public void SaveAsDefaults(bool p_IncludeTemplateSettings = false, bool p_IncludeReportSettings = false)
        {
            PersistenceStore store = new PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath);
            WriteProperties(store);
            ScheduleAuditSettings.SaveAsDefaults();
            TaskTableSettings.SaveAsDefaults();
            if (p_IncludeTemplateSettings) TaskTemplateSettings.SaveAsDefaults();
            if (p_IncludeReportSettings) ReportSettings.SaveAsDefaults();
        }
        /// <summary>
        /// Mirrors SaveAsDefaults: the same groups are read under the same flags, with Gantt
        /// options again left out.
        /// </summary>
        public void ReadDefaults(bool p_IncludeTemplateSettings = false, bool p_IncludeReportSettings = false)
        {
            PersistenceStore store = new PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath);
            ReadProperties(store);
            ScheduleAuditSettings.ReadDefaults();
            TaskTableSettings.ReadDefaults();
            if (p_IncludeTemplateSettings) TaskTemplateSettings.ReadDefaults();
            if (p_IncludeReportSettings) ReportSettings.ReadDefaults();
        }
        /// <summary>
        /// Targets the active workbook with every optional group left out, so only the options and
        /// the audit and task table settings move.
        /// </summary>
        public void SaveToWorkbook()
        { this.SaveToWorkbook(m_SRAMain.Context.ExcelApplication.ActiveWorkbook, false, false, false); }
        public void ReadFromWorkbook()
        { this.ReadFromWorkbook(m_SRAMain.Context.ExcelApplication.ActiveWorkbook, false, false, false); }
        public void SaveToWorkbook(Excel.Workbook p_Workbook, bool p_IncludeTemplateSettings = false, bool p_IncludeGanttChartOptions = false, bool p_IncludeReportSettings = false)
        {
            // The previous state is kept so the finally block can restore it whether the save
            // succeeds or throws.
            OperationState saveState = m_SRAMain.OperationState;
            m_SRAMain.OperationState = OperationState.SettingsUpdate;

            InterfaceState iState = null;
            try
            {
                // The returned interface state is restored in the finally block. It stays null if
                // this call throws, which the null check there covers.
                iState = XLApplication.SetInterfaceState(p_Workbook.Application, null, true, true, true, true, true, false);

                // A missing serialization sheet aborts the save with an error that can be shown to
                // the user; the finally block still restores both states.
                Excel.Worksheet ws = Utility.GetSRASheetByName(p_Workbook, "ro_SRA_Main", false);
                if (ws == null)
                { throw new PalDisplayableException("Serialization worksheet was not found in the active workbook."); }

                // The four options go to this sheet before the sub-settings save themselves to the
                // same workbook.
                AddinPersistenceStore store = new AddinPersistenceStore(m_SRAMain.Context, ws, XLNAME_ROOT);
                this.WriteProperties(store);
                this.ScheduleAuditSettings.SaveToWorkbook(p_Workbook);
                this.TaskTableSettings.SaveToWorkbook(p_Workbook);
                if (p_IncludeTemplateSettings) this.TaskTemplateSettings.SaveToWorkbook(p_Workbook);
                if (p_IncludeGanttChartOptions) this.GanttChartOptions.SaveToWorkbook(p_Workbook);
                if (p_IncludeReportSettings) this.ReportSettings.SaveToWorkbook(p_Workbook);
            }
            catch (Exception) { throw; }
            finally
            {
                if (iState != null) iState.Restore(p_Workbook.Application, false);
                m_SRAMain.OperationState = saveState;
            }
        }
        /// <summary>
        /// Unlike the save, this leaves the operation and interface states alone. It throws the
        /// same displayable error before reading anything when the sheet is missing.
        /// </summary>
        public void ReadFromWorkbook(Excel.Workbook p_Workbook, bool p_IncludeTemplateSettings = false, bool p_IncludeGanttChartOptions = false, bool p_IncludeReportSettings = false)
        {
            Excel.Worksheet ws = Utility.GetSRASheetByName(p_Workbook, "ro_SRA_Main", false);
            if (ws == null) throw new PalDisplayableException("Serialization worksheet was not found in the active workbook.");

            AddinPersistenceStore store = new AddinPersistenceStore(m_SRAMain.Context, ws, XLNAME_ROOT);
            this.ReadProperties(store);

            // Example: settings last read from Book1, now reading Book2. The names differ, so
            // WorkbookName becomes Book2 and all three worksheet bindings are rebuilt. Reading
            // Book1 again rebuilds only the bindings that are still null.
            bool isNewSheet = this.WorkbookName != p_Workbook.Name;
            if (isNewSheet) this.WorkbookName = p_Workbook.Name;
            // The TaskWorksheet receives the sheet name and type, and for the model sheet hidden
            // visibility.
            if (isNewSheet || this.TaskInternalWS == null) this.TaskInternalWS = new TaskWorksheet(m_SRAMain.Context, ScheduleWorksheetType.TaskInternal, p_Workbook, "ro_SRA_Model", Excel.XlSheetVisibility.xlSheetHidden);
            if (isNewSheet || this.TaskTemplateWS == null) this.TaskTemplateWS = new TaskWorksheet(m_SRAMain.Context, ScheduleWorksheetType.TaskTemplate, p_Workbook, "Model");
            // The statistics sheet is only looked up here, never created.
            if (isNewSheet || this.TaskStatisticsWS == null) this.TaskStatisticsWS = Utility.GetSRASheetByName(p_Workbook, "ro_SRA_Statistics", false);
            this.ScheduleAuditSettings.ReadFromWorkbook(p_Workbook);
            this.TaskTableSettings.ReadFromWorkbook(p_Workbook);
            if (p_IncludeTemplateSettings) this.TaskTemplateSettings.ReadFromWorkbook(p_Workbook);
            if (p_IncludeGanttChartOptions) this.GanttChartOptions.ReadFromWorkbook(p_Workbook);
            if (p_IncludeReportSettings) this.ReportSettings.ReadFromWorkbook(p_Workbook);
        }
        #endregion
        #region Private Methods
        /// <summary>
        /// Values go through the public setters, so every store fills the same fields.
        /// </summary>
        private void ReadProperties(PersistenceStore p_Store)
        {
            this.UsePercentComplete = p_Store.ReadValue(SETTINGID_USEPERCENTCOMPLETE, null, SETTINGID_USEPERCENTCOMPLETE_DEFAULT);
            this.CalculateTaskCost = p_Store.ReadValue(SETTINGID_CALCULATETASKCOST, null, SETTINGID_CALCULATETASKCOST_DEFAULT);
            this.CalculateCriticalPath = p_Store.ReadValue(SETTINGID_CALCULATECRITICALPATH, null, SETTINGID_CALCULATECRITICALPATH_DEFAULT);
            this.CheckForScheduleChangesOnWorkbookOpen = p_Store.ReadValue(SETTINGID_CHECKFORSCHEDULECHANGESONWORKBOOKOPEN, null, SETTINGID_CHECKFORSCHEDULECHANGESONWORKBOOKOPEN_DEFAULT);
        }

        /// <summary>
        /// Writes the same four keys that ReadProperties reads, so a save followed by a read brings
        /// back the same options.
        /// </summary>
        private void WriteProperties(PersistenceStore p_Store)
        {
            p_Store.WriteValue(SETTINGID_USEPERCENTCOMPLETE, null, this.UsePercentComplete);
            p_Store.WriteValue(SETTINGID_CALCULATETASKCOST, null, this.CalculateTaskCost);
            p_Store.WriteValue(SETTINGID_CALCULATECRITICALPATH, null, this.CalculateCriticalPath);
            p_Store.WriteValue(SETTINGID_CHECKFORSCHEDULECHANGESONWORKBOOKOPEN, null, this.CheckForScheduleChangesOnWorkbookOpen);
        }
        #endregion
    }
    #endregion
}
