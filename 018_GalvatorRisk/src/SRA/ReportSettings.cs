/*
 * Keeps nine report options in memory and copies them to and from three kinds of PersistenceStore:
 * built-in defaults, a registry path, and an AddinPersistenceStore on the workbook's ro_SRA_Main
 * sheet rooted at XLNAME_ROOT. Every load goes through ReadProperties and every save through
 * WriteProperties, and both use the same key constants, so the two must stay in step. The
 * constructor loads once, from internal defaults or the registry. SaveAsDefaults and ReadDefaults
 * then reuse the registry path it computed. Workbook saves switch the owning SRAMain to
 * SettingsUpdate and take an Excel interface state, and both are restored in finally.
 */
using System;
using DTXLNative = Galvator.DT.XLUtil.Native;
using DTXLUtil = Galvator.DT.XLUtil;
using Galvator.Risk.Schedule;
using DTReporting = Galvator.DT.Reporting;
using DTCore = Galvator.DT.Core;

namespace Galvator.Risk.SRA
{
    internal class ReportSettings
    {
        #region Constants
        /// <summary>
        /// Each SETTINGID_ string is a storage key, and the matching _DEFAULT is the value passed
        /// to ReadProperties as the fallback. Renaming a key leaves values saved under the old key
        /// unread.
        /// </summary>
        private const string SETTINGID_DISPLAY_CRITICAL_INDEX = "DisplayCriticalIndex";
        private const bool SETTINGID_DISPLAY_CRITICAL_INDEX_DEFAULT = true;
        private const string SETTINGID_FINISH_DATES_MIDDLE_POINT_STATISTIC = "FinishDatesMid";
        private const DTCore.DistributionStatistic SETTINGID_FINISH_DATES_MIDDLE_POINT_STATISTIC_DEFAULT = DTCore.DistributionStatistic.Mode;
        private const string SETTINGID_FINISH_DATES_PERCENTILE = "FinishDatesPercentile";
        /// <summary>
        /// Percentiles are kept as fractions: 0.95 for finish dates here, and 0.05 for start dates
        /// further down.
        /// </summary>
        private const double SETTINGID_FINISH_DATES_PERCENTILE_DEFAULT = 0.95;
        private const string SETTINGID_HIGHLIGHT_CRITICAL_INDEX = "HighlightCriticalIndex";
        private const bool SETTINGID_HIGHLIGHT_CRITICAL_INDEX_DEFAULT = true;
        private const string SETTINGID_HIGHLIGHT_CRITICAL_INDEX_LIMIT = "HighlightCriticalIndexLimit";
        private const double SETTINGID_HIGHLIGHT_CRITICAL_INDEX_LIMIT_DEFAULT = 0.95;
        private const string SETTINGID_REPORT_PLACEMENT = "ReportPlacement";
        private const DTReporting.ReportExcelWorkbookType SETTINGID_REPORT_PLACEMENT_DEFAULT = DTReporting.ReportExcelWorkbookType.NewWorkbook;
 
        //Sim / Iteration Result Picker
        private const string SETTINGID_REPORT_SIM_RESULT_INDEX = "SimResultIndex";
        private const int SETTINGID_REPORT_SIM_RESULT_INDEX_DEFAULT = 1; //Sim 1, or Deterministic
 
        private const string SETTINGID_START_DATES_MIDDLE_POINT_STATISTIC = "StartDatesMid";
        private const DTCore.DistributionStatistic SETTINGID_START_DATES_MIDDLE_POINT_STATISTIC_DEFAULT = DTCore.DistributionStatistic.Mode;
        private const string SETTINGID_START_DATES_PERCENTILE = "StartDatesPercentile";
        private const double SETTINGID_START_DATES_PERCENTILE_DEFAULT = 0.05;
        /// <summary>
        /// Root passed to the AddinPersistenceStore for workbook saves. The import and audit
        /// settings classes pass their own roots for the same ro_SRA_Main sheet.
        /// </summary>
        private const string XLNAME_ROOT = "__SRA_ReportOptions";
        /// <summary>
        /// Appended to Context.SettingDefaults[false] in the constructor to form the registry path
        /// used for defaults.
        /// </summary>
        internal const string REGISTRY_ROOT = @"\SRA\ScheduleSettings";
        #endregion //Constants
        #region Members
        /// <summary>
        /// Set once in the constructor and reused by SaveAsDefaults and ReadDefaults. Those methods
        /// therefore address the registry even when the constructor read internal defaults.
        /// </summary>
        private string m_DefaultsRegistryPath;
        private bool m_DisplayCriticalIndex;
        private double m_FinishDatesPercentile;
        private DTCore.DistributionStatistic m_FinishDatesStatistic;
        private double m_HighlightCriticalIndexValue;
        private bool m_HighlightCriticalTasksWithCriticalIndexGT;
        private DTReporting.ReportExcelWorkbookType m_ReportPlacement;
        private int m_SimulationResultIndex;
        /// <summary>
        /// Owner whose Context supplies Excel, the registry base and the localization, and whose
        /// OperationState is switched during workbook saves.
        /// </summary>
        private SRAMain m_SRAMain;
        private double m_StartDatesPercentile;
        private DTCore.DistributionStatistic m_StartDatesStatistic;
        #endregion // Members
        #region Constructor
        public ReportSettings(SRAMain p_SRAMain, bool p_UseInternalDefaults = false)
        {
            m_SRAMain = p_SRAMain;
            m_DefaultsRegistryPath = p_SRAMain.Context.SettingDefaults[false] + REGISTRY_ROOT;
            DTCore.PersistenceStore l_Store = p_UseInternalDefaults
                ? new DTCore.PersistenceStore(DTCore.PersistenceStore.StorageLocation.InternalDefaults)
                : new DTCore.PersistenceStore(DTCore.PersistenceStore.StorageLocation.Registry,
                        m_DefaultsRegistryPath);
            ReadProperties(l_Store);
        }
        #endregion //Constructor
        #region Properties
        /// <summary>
        /// The properties are plain pass-throughs with no range or enum checks, so whatever is set
        /// is what WriteProperties persists; for example, a percentile of 1.5 is saved as 1.5.
        /// </summary>
        public double StartDatesPercentile
        {
            get { return m_StartDatesPercentile; }
            set { m_StartDatesPercentile = value; }
        }
        public DTCore.DistributionStatistic StartDatesStatistic
        {
            get { return m_StartDatesStatistic; }
            set { m_StartDatesStatistic = value; }
        }
        public double FinishDatesPercentile
        {
            get { return m_FinishDatesPercentile; }
            set { m_FinishDatesPercentile = value; }
        }
        public DTCore.DistributionStatistic FinishDatesStatistic
        {
            get { return m_FinishDatesStatistic; }
            set { m_FinishDatesStatistic = value; }
        }
        public bool DisplayCriticalIndex
        {
            get { return m_DisplayCriticalIndex; }
            set { m_DisplayCriticalIndex = value; }
        }
        public bool HighlightCriticalTasksWithCriticalIndexGT
        {
            get { return m_HighlightCriticalTasksWithCriticalIndexGT; }
            set { m_HighlightCriticalTasksWithCriticalIndexGT = value; }
        }
        public double HighlightCriticalIndexValue
        {
            get { return m_HighlightCriticalIndexValue; }
            set { m_HighlightCriticalIndexValue = value; }
        }
        public int SimulationResultIndex
        {
            get { return m_SimulationResultIndex; }
            set { m_SimulationResultIndex = value; }
        }
        public DTReporting.ReportExcelWorkbookType ReportPlacement
        {
            get { return m_ReportPlacement; }
            set { m_ReportPlacement = value; }
        }
        #endregion //Properties
        #region Public methods
        /// <summary>
        /// Overwrites the registry defaults with the current in-memory values and does not touch
        /// any workbook.
        /// </summary>
        public void SaveAsDefaults()
        {
            DTCore.PersistenceStore l_Store = new DTCore.PersistenceStore(DTCore.PersistenceStore.StorageLocation.Registry,
                    m_DefaultsRegistryPath);
            WriteProperties(l_Store);
        }

        /// <summary>
        /// Replaces all nine in-memory values from the registry; a key absent there takes its
        /// _DEFAULT constant.
        /// </summary>
        public void ReadDefaults()
        {
            DTCore.PersistenceStore l_Store = new DTCore.PersistenceStore(DTCore.PersistenceStore.StorageLocation.Registry,
                    m_DefaultsRegistryPath);
            ReadProperties(l_Store);
        }

        public void SaveToWorkbook()
        {
            // Targets whichever workbook is active at the moment of the call.
            SaveToWorkbook(m_SRAMain.Context.ExcelApplication.ActiveWorkbook);
        }
        public void SaveToWorkbook(Microsoft.Office.Interop.Excel.Workbook p_Workbook)
        {
            // The previous state is captured before the switch so the finally block can put it
            // back even if the sheet is absent or a write throws.
            var l_PreviousState = m_SRAMain.OperationState;
            m_SRAMain.OperationState = OperationState.SettingsUpdate;
            DTXLUtil.InterfaceState interfaceState = null;
            try
            {
                // If this call throws, interfaceState stays null and the null-conditional Restore
                // in finally is skipped, while OperationState is still restored.
                interfaceState = DTXLUtil.XLApplication.SetInterfaceState(p_Workbook.Application);

                var sheet = p_Workbook.GetSRASheetByName("ro_SRA_Main", false);
                // A workbook without the ro_SRA_Main sheet stops the save with a displayable
                // exception before anything is written.
                if (sheet == null)
                    throw new DTCore.PalDisplayableException("Serialization worksheet was not found in the active workbook.");

                var l_Store = new DTXLUtil.AddinPersistenceStore(m_SRAMain.Context, sheet, XLNAME_ROOT);
                WriteProperties(l_Store);
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                interfaceState?.Restore(p_Workbook.Application);

                m_SRAMain.OperationState = l_PreviousState;
            }

        }

        /// <summary>
        /// Unlike SaveToWorkbook, reading changes neither OperationState nor the interface state.
        /// There is also no overload that defaults to the active workbook.
        /// </summary>
        public void ReadFromWorkbook(Microsoft.Office.Interop.Excel.Workbook p_Workbook)
        {
            var sheet = p_Workbook.GetSRASheetByName("ro_SRA_Main", false);
            if (sheet == null)
                throw new DTCore.PalDisplayableException("Serialization worksheet was not found in the active workbook.");

            DTXLUtil.AddinPersistenceStore l_Store = new DTXLUtil.AddinPersistenceStore(m_SRAMain.Context, sheet, XLNAME_ROOT);
            ReadProperties(l_Store);
        }
        #endregion //Public methods

        #region Internal methods
        /// <summary>
        /// Writes all nine properties under the keys ReadProperties reads, passing null as the
        /// second argument throughout. Enums go through WriteEnum and all other values through
        /// WriteValue.
        /// </summary>
        private void WriteProperties(DTCore.PersistenceStore p_Store)
        {
            p_Store.WriteValue(SETTINGID_START_DATES_PERCENTILE, null, StartDatesPercentile);
            p_Store.WriteEnum(SETTINGID_START_DATES_MIDDLE_POINT_STATISTIC, null, StartDatesStatistic);
            p_Store.WriteValue(SETTINGID_FINISH_DATES_PERCENTILE, null, FinishDatesPercentile);
            p_Store.WriteEnum(SETTINGID_FINISH_DATES_MIDDLE_POINT_STATISTIC, null, FinishDatesStatistic);
            p_Store.WriteValue(SETTINGID_DISPLAY_CRITICAL_INDEX, null, DisplayCriticalIndex);
            p_Store.WriteValue(SETTINGID_HIGHLIGHT_CRITICAL_INDEX, null, HighlightCriticalTasksWithCriticalIndexGT);
            p_Store.WriteValue(SETTINGID_HIGHLIGHT_CRITICAL_INDEX_LIMIT, null, HighlightCriticalIndexValue);
            p_Store.WriteValue(SETTINGID_REPORT_SIM_RESULT_INDEX, null, SimulationResultIndex);
            p_Store.WriteEnum(SETTINGID_REPORT_PLACEMENT, null, ReportPlacement);
        }

        /// <summary>
        /// Assigns every property on each load, so no value from before survives. An empty store
        /// gives 0.05 and Mode for start dates, 0.95 and Mode for finish dates, both critical-index
        /// flags true with limit 0.95, result index 1 and placement NewWorkbook.
        /// </summary>
        private void ReadProperties(DTCore.PersistenceStore p_Store)
        {
            StartDatesPercentile = p_Store.ReadValue(SETTINGID_START_DATES_PERCENTILE, null, SETTINGID_START_DATES_PERCENTILE_DEFAULT);
            StartDatesStatistic = p_Store.ReadEnum(SETTINGID_START_DATES_MIDDLE_POINT_STATISTIC, null, SETTINGID_START_DATES_MIDDLE_POINT_STATISTIC_DEFAULT);
            FinishDatesPercentile = p_Store.ReadValue(SETTINGID_FINISH_DATES_PERCENTILE, null, SETTINGID_FINISH_DATES_PERCENTILE_DEFAULT);
            FinishDatesStatistic = p_Store.ReadEnum(SETTINGID_FINISH_DATES_MIDDLE_POINT_STATISTIC, null, SETTINGID_FINISH_DATES_MIDDLE_POINT_STATISTIC_DEFAULT);
            DisplayCriticalIndex = p_Store.ReadValue(SETTINGID_DISPLAY_CRITICAL_INDEX, null, SETTINGID_DISPLAY_CRITICAL_INDEX_DEFAULT);
            HighlightCriticalTasksWithCriticalIndexGT = p_Store.ReadValue(SETTINGID_HIGHLIGHT_CRITICAL_INDEX, null, SETTINGID_HIGHLIGHT_CRITICAL_INDEX_DEFAULT);
            HighlightCriticalIndexValue = p_Store.ReadValue(SETTINGID_HIGHLIGHT_CRITICAL_INDEX_LIMIT, null, SETTINGID_HIGHLIGHT_CRITICAL_INDEX_LIMIT_DEFAULT);
            SimulationResultIndex = p_Store.ReadValue(SETTINGID_REPORT_SIM_RESULT_INDEX, null, SETTINGID_REPORT_SIM_RESULT_INDEX_DEFAULT);
            ReportPlacement = p_Store.ReadEnum(SETTINGID_REPORT_PLACEMENT, null, SETTINGID_REPORT_PLACEMENT_DEFAULT);
        }
        #endregion //Internal methods
    }
}
