/*
 * Holds the settings used when applying a task template to schedule tasks, and moves them between
 * the registry, built-in defaults and a serialization worksheet inside a workbook. Every load path
 * builds a PersistenceStore and hands it to ReadProperties, which fills each property from the
 * store and falls back to the values in the Defaults region. Every save path hands a store to
 * WriteProperties, which writes the same keys back. Output-column choices are kept as a
 * pipe-joined string of column names and expanded into dictionaries keyed by the default column
 * lists. The truncation list is rebuilt from defaults on every read and is never written.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Office.Interop.Excel;
using Galvator.DT.Core;
using Galvator.DT.CoreUI;
using Galvator.DT.ParseExcelFormula;
using Galvator.DT.ParseExcelFormula.ObjectModel;
using Galvator.DT.XLUtil;
using Galvator.DT.Simulation;
using Galvator.Risk.Main;
using Galvator.Risk.Reporting;
using Galvator.Risk.Schedule;

namespace Galvator.Risk.SRA
{
    /// <summary>
    /// One instance per owner; its state is replaced wholesale by each ReadProperties call, so
    /// edits made before a ReadDefaults or ReadFromWorkbook call are discarded.
    /// </summary>
    internal class TaskTemplateSettings
    {
        /// <summary>
        /// Source of the Context used for the registry path, graphing preferences and the active
        /// workbook, and of the OperationState that SaveToWorkbook switches temporarily.
        /// </summary>
        internal readonly SRAMain m_SRAMain;

        /// <summary>
        /// Set once in the constructor from SettingDefaults[false] plus REGISTRY_ROOT, so
        /// ReadDefaults and SaveAsDefaults use the same key even when the object was first filled
        /// from internal defaults.
        /// </summary>
        private readonly string m_DefaultsRegistryPath;
        /// <summary>
        /// Replaced with a fresh default list by every ReadProperties call and not written by
        /// WriteProperties, so truncation edits last only until the next read.
        /// </summary>
        private List<TimeUnitTruncation> m_TimeUnitTruncationList;
        /// <summary>
        /// Keys are exactly the columns in the matching default array; the value says whether that
        /// column is selected, so a column outside that array can never be selected.
        /// </summary>
        private Dictionary<ColumnNames, bool> m_OutputSummaryTaskColumns;
        private Dictionary<ColumnNames, bool> m_OutputSubTaskColumns;
        private Dictionary<ColumnNames, bool> m_OutputMilestoneTaskColumns;

        /// <summary>
        /// Appended to the defaults root taken from the context to form the registry key for these
        /// settings.
        /// </summary>
        internal const string REGISTRY_ROOT = @"\SRA\TaskTemplateSettings";
        /// <summary>
        /// Root name passed to AddinPersistenceStore so these settings are kept apart from other
        /// settings on the serialization worksheet.
        /// </summary>
        internal const string XLNAME_ROOT = "__SRA_TaskTemplateSettings";
        
        /// <summary>
        /// These ids are the keys in both the registry and the workbook store; renaming one means
        /// values saved under the old key are no longer found and the read falls back to the
        /// default.
        /// </summary>
        internal const string SETTINGID_TEMPLATETYPE = "TemplateType";
        internal const string SETTINGID_DISTRIBUTIONTYPE = "DistributionType";

        internal const string SETTINGID_SHOWPARAMINFO = "ShowParamInfo";
        internal const string SETTINGID_SKIPMANUALDISTRIBUTIONS = "SkipManualDistributions";

        internal const string SETTINGID_OPTIMISTICVALUE = "OptimisticValue";
        internal const string SETTINGID_MOSTLIKELYVALUE = "MostLikelyValue";
        internal const string SETTINGID_PESSIMISTICVALUE = "PessimisticValue";
        internal const string SETTINGID_BOTTOMPERCENTILE = "BottomPercentile";
        internal const string SETTINGID_TOPPERCENTILE = "TopPercentile";
        internal const string SETTINGID_STANDARDDEVIATION = "StandardDeviation";
        internal const string SETTINGID_ALPHA1 = "Alpha1";
        internal const string SETTINGID_ALPHA2 = "Alpha2";

        internal const string SETTINGID_OUTPUTSUMMARYTASKS = "OutputSummaryTasks";
        internal const string SETTINGID_OUTPUTSUBTASKS = "OutputSubTasks";
        internal const string SETTINGID_OUTPUTMILESTONETASKS = "OutputMilestoneTasks";

        internal const string SETTINGID_OUTPUTSUMMARYTASKCOLUMNS = "OutputSummaryTaskColumns";
        internal const string SETTINGID_OUTPUTSUBTASKCOLUMNS = "OutputSubTaskColumns";
        internal const string SETTINGID_OUTPUTMILESTONETASKCOLUMNS = "OutputMilestoneTaskColumns";
        
        /// <summary>
        /// With p_UseInternalDefaults set, the first read comes from the InternalDefaults store
        /// rather than the registry, so saved user defaults are ignored for this one load.
        /// </summary>
        internal TaskTemplateSettings(SRAMain p_SRAMain, bool p_UseInternalDefaults = false)
        {
            m_SRAMain = p_SRAMain;
            m_DefaultsRegistryPath = m_SRAMain.Context.SettingDefaults[false] + REGISTRY_ROOT;

            var persistStore = (p_UseInternalDefaults) ?
                new PersistenceStore(PersistenceStore.StorageLocation.InternalDefaults) :
                new PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath);

            ReadProperties(persistStore);
        }

        #region Properties
        /// <summary>
        /// Read before the three estimate values, because their fallbacks depend on it.
        /// </summary>
        internal TaskTemplateType TemplateType { get; set; }
        internal TaskTemplateDistributionType DistributionType { get; set; }

        internal bool ShowParamInfo { get; set; }
        internal bool SkipManualDistributions { get; set; }

        /// <summary>
        /// How these three numbers are read depends on TemplateType; for example the defaults for
        /// PercChangeFromOriginalDuration (-0.25, 0, 0.5) are those for PercOfOriginalDuration
        /// (0.75, 1, 1.5) minus 1.
        /// </summary>
        internal double OptimisticValue { get; set; }
        internal double MostLikelyValue { get; set; }
        internal double PessimisticValue { get; set; }
        internal double BottomPercentile { get; set; }
        internal double TopPercentile { get; set; }
        internal double StandardDeviation { get; set; }
        internal double Alpha1 { get; set; }
        internal double Alpha2 { get; set; }

        /// <summary>
        /// Neither read nor written by the persistence methods, so a new instance always starts
        /// with false.
        /// </summary>
        internal bool TruncationEnabled { get; set; }

        internal bool OutputSummaryTasks { get; set; }
        internal bool OutputSubTasks { get; set; }
        internal bool OutputMilestoneTasks { get; set; }

        /// <summary>
        /// These getters return the live dictionaries, so callers can flip a column's flag and
        /// WriteProperties will save it; a later read replaces the instances, which leaves any held
        /// reference stale.
        /// </summary>
        internal IDictionary<ColumnNames, bool> OutputSummaryTaskColumns { get { return m_OutputSummaryTaskColumns; } }
        internal IDictionary<ColumnNames, bool> OutputSubTaskColumns { get { return m_OutputSubTaskColumns; } }
        internal IDictionary<ColumnNames, bool> OutputMilestoneTaskColumns { get { return m_OutputMilestoneTaskColumns; } }

        /// <summary>
        /// None of these flags is touched by ReadProperties or WriteProperties, so they are never
        /// persisted and are not reset by a reload.
        /// </summary>
        internal bool ShowParamInfoChanged { get; set; }
        internal bool DistributionTypeChanged { get; set; }
        internal bool OptimisticValueChanged { get; set; }
        internal bool MostLikelyValueChanged { get; set; }
        internal bool PessimisticValueChanged { get; set; }
        internal bool BottomPercentileChanged { get; set; }
        internal bool TopPercentileChanged { get; set; }
        internal bool StandardDeviationChanged { get; set; }
        internal bool Alpha1Changed { get; set; }
        internal bool Alpha2Changed { get; set; }

        /// <summary>
        /// Returns null for a unit that has no entry in the list.
        /// </summary>
        internal TimeUnitTruncation getTruncation(TaskTimeUnitType p_TimeUnitType)
        {
            return m_TimeUnitTruncationList.FirstOrDefault(x => x.TimeUnitType == p_TimeUnitType);
        }

        /// <summary>
        /// Changes the shared entry in place, so an object obtained earlier from getTruncation sees
        /// the new bounds; a unit with no entry throws rather than being added.
        /// </summary>
        internal void setTruncation(TaskTimeUnitType p_TimeUnitType, double p_Min, double p_Max)
        {
            var tunit = m_TimeUnitTruncationList.FirstOrDefault(x => x.TimeUnitType == p_TimeUnitType);
            if (tunit == null)
            {
                throw new IndexOutOfRangeException("TimeUnitType");
            }

            tunit.Minimum = p_Min;
            tunit.Maximum = p_Max;
        }
        #endregion Properties

        #region Defaults
        /// <summary>
        /// Static so callers can reset values for a chosen template without an instance;
        /// ReadProperties calls it with the TemplateType it has just read, so a template type
        /// outside these four cases makes the read throw.
        /// </summary>
        internal static double getDefaultOptimisticValue(TaskTemplateType p_TaskTemplateType)
        {
            switch (p_TaskTemplateType)
            {
                case TaskTemplateType.PercOfOriginalDuration:
                    return 0.75;
                case TaskTemplateType.PercChangeFromOriginalDuration:
                    return -0.25;
                case TaskTemplateType.ExplicitTimeEstimation:
                    return 0.75;
                // PlusMinusExplicitTimeEstimation centres on 0 with a symmetric spread of -1 to 1.
                case TaskTemplateType.PlusMinusExplicitTimeEstimation:
                    return -1;
                default:
                    throw new IndexOutOfRangeException(SETTINGID_TEMPLATETYPE);
            }
        }
        internal static double getDefaultMostLikelyValue(TaskTemplateType p_TaskTemplateType)
        {
            switch (p_TaskTemplateType)
            {
                case TaskTemplateType.PercOfOriginalDuration:
                    return 1;
                case TaskTemplateType.PercChangeFromOriginalDuration:
                    return 0;
                case TaskTemplateType.ExplicitTimeEstimation:
                    return 1;
                case TaskTemplateType.PlusMinusExplicitTimeEstimation:
                    return 0;
                default:
                    throw new IndexOutOfRangeException(SETTINGID_TEMPLATETYPE);
            }
        }
        internal static double getDefaultPessimisticValue(TaskTemplateType p_TaskTemplateType)
        {
            switch (p_TaskTemplateType)
            {
                case TaskTemplateType.PercOfOriginalDuration:
                    return 1.5;
                case TaskTemplateType.PercChangeFromOriginalDuration:
                    return 0.5;
                case TaskTemplateType.ExplicitTimeEstimation:
                    return 1.5;
                case TaskTemplateType.PlusMinusExplicitTimeEstimation:
                    return 1;
                default:
                    throw new IndexOutOfRangeException(SETTINGID_TEMPLATETYPE);
            }
        }
        /// <summary>
        /// Builds one entry per handled enum value, in the enum's declaration order, with a minimum
        /// of 0 and a maximum chosen per unit family; for example every day variant gets 0 to 100
        /// and Hours gets 0 to 10.
        /// </summary>
        private List<TimeUnitTruncation> getDefaultTimeUnitTruncationList()
        {
            var timeUnitTruncationList = new List<TimeUnitTruncation>();
            foreach (TaskTimeUnitType returnValue in Enum.GetValues(typeof(TaskTimeUnitType)))
            {
                double tmin, tmax;
                switch (returnValue)
                {
                    case TaskTimeUnitType.Years:
                    case TaskTimeUnitType.YearsE:
                        tmin = 0;
                        tmax = 100;
                        break;
                    case TaskTimeUnitType.Months:
                    case TaskTimeUnitType.Month:
                    case TaskTimeUnitType.MonthsE:
                    case TaskTimeUnitType.MonthE:
                        tmin = 0;
                        tmax = 60;
                        break;
                    case TaskTimeUnitType.Quarters:
                    case TaskTimeUnitType.Quarter:
                    case TaskTimeUnitType.QuartersE:
                    case TaskTimeUnitType.QuarterE:
                        tmin = 0;
                        tmax = 40;
                        break;
                    case TaskTimeUnitType.Weeks:
                    case TaskTimeUnitType.Week:
                    case TaskTimeUnitType.WeeksE:
                    case TaskTimeUnitType.WeekE:
                        tmin = 0;
                        tmax = 60;
                        break;
                    case TaskTimeUnitType.Pays:
                    case TaskTimeUnitType.Pay:
                    case TaskTimeUnitType.PaysE:
                    case TaskTimeUnitType.PayE:
                        tmin = 0;
                        tmax = 52;
                        break;
                    case TaskTimeUnitType.SemiMonthlies:
                    case TaskTimeUnitType.SemiMonthly:
                    case TaskTimeUnitType.SemiMonthliesE:
                    case TaskTimeUnitType.SemiMonthlyE:
                        tmin = 0;
                        tmax = 36;
                        break;
                    case TaskTimeUnitType.Days:
                    case TaskTimeUnitType.Day:
                    case TaskTimeUnitType.DaysE:
                    case TaskTimeUnitType.DayE:
                        tmin = 0;
                        tmax = 100;
                        break;
                    case TaskTimeUnitType.Hours:
                        tmin = 0;
                        tmax = 10;
                        break;
                    default:
                        // The enum also holds the engine's and the elapsed units, which have no truncation defaults.
                        continue;
                }
                var tunit = new TimeUnitTruncation(returnValue, tmin, tmax);
                timeUnitTruncationList.Add(tunit);
            }

            return timeUnitTruncationList;
        }
        /// <summary>
        /// A fixed fallback, unlike the percentiles, which depend on preferences.
        /// </summary>
        private double getDefaultStdDeviation()
        {
            return 0.10;
        }
        /// <summary>
        /// Taken from the graphing preferences at the moment of reading, so the fallback follows
        /// whatever the user has set there rather than a constant.
        /// </summary>
        private double getDefaultBottomPercentile()
        {
            return m_SRAMain.Context.Preferences.Graphing.DistLeftDelimiter;
        }
        private double getDefaultTopPercentile()
        {
            return m_SRAMain.Context.Preferences.Graphing.DistRightDelimiter;
        }
        /// <summary>
        /// Both alpha fallbacks are 2.
        /// </summary>
        private double getDefaultAlpha1()
        {
            return 2;
        }
        private double getDefaultAlpha2()
        {
            return 2;
        }
        /// <summary>
        /// This array is both the full key set of the summary dictionary and the default selection;
        /// it alone includes PercentCritical, which the sub-task and milestone arrays lack.
        /// </summary>
        private ColumnNames[] getDefaultOutputSummaryTaskColumns()
        {
            return new ColumnNames[]
            {
                ColumnNames.Summary,
                ColumnNames.Milestone,
                ColumnNames.PercentCritical,
                ColumnNames.TotalSlack,
                ColumnNames.Criticality,
                ColumnNames.ES,
                ColumnNames.EF,
                ColumnNames.LS,
                ColumnNames.LF
            };
        }
        private ColumnNames[] getDefaultOutputSubTaskColumns()
        {
            return new ColumnNames[]
            {
                ColumnNames.Summary,
                ColumnNames.Milestone,
                ColumnNames.TotalSlack,
                ColumnNames.Criticality,
                ColumnNames.ES,
                ColumnNames.EF,
                ColumnNames.LS,
                ColumnNames.LF 
            };
        }
        private ColumnNames[] getDefaultOutputMilestoneTaskColumns()
        {
            return new ColumnNames[]
            {
                ColumnNames.Summary,
                ColumnNames.Milestone,
                ColumnNames.TotalSlack,
                ColumnNames.Criticality,
                ColumnNames.ES,
                ColumnNames.EF,
                ColumnNames.LS,
                ColumnNames.LF
            };
        }
        #endregion Defaults

        #region Registry Functions
        /// <summary>
        /// Reloads everything from the registry key, replacing current values and resetting the
        /// truncation list.
        /// </summary>
        public void ReadDefaults()
        {
            var persistStore = new PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath);
            ReadProperties(persistStore);
        }
        /// <summary>
        /// Writes the current values to the registry key so that later instances built without
        /// internal defaults start from them.
        /// </summary>
        public void SaveAsDefaults()
        {
            var persistStore = new PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath);
            WriteProperties(persistStore);
        }
        #endregion Registry Functions

        #region Model Serialization
        /// <summary>
        /// Sets OperationState to SettingsUpdate for the duration of the write, and the finally
        /// block restores both it and the Excel interface state even when the worksheet is missing
        /// or a write throws; the catch only rethrows.
        /// </summary>
        public void SaveToWorkbook(Workbook p_Workbook)
        {
            OperationState origState = m_SRAMain.OperationState;
            m_SRAMain.OperationState = OperationState.SettingsUpdate;

            InterfaceState intState = null;

            try
            {
                // If this call throws, intState stays null and the finally block skips the restore
                // through the null-conditional call.
                intState = XLApplication.SetInterfaceState(p_Workbook.Application, "");

                // The sheet lookup happens after the interface state change, so a missing sheet
                // still passes through the restore in the finally block.
                Worksheet ws = Utility.GetSRASheetByName(p_Workbook, Constants.SERIALIZATION_WORKSHEET_NAME, false);
                if (ws == null)
                {
                    throw new PalDisplayableException("Serialization worksheet was not found in the active workbook.");
                }

                var persistStore = new AddinPersistenceStore(m_SRAMain.Context, ws, XLNAME_ROOT);
                WriteProperties(persistStore);
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                intState?.Restore(p_Workbook.Application, false);
                m_SRAMain.OperationState = origState;
            }
        }
        /// <summary>
        /// Targets whatever workbook is active at call time.
        /// </summary>
        public void SaveToWorkbook()
        {
            SaveToWorkbook(m_SRAMain.Context.ExcelApplication.ActiveWorkbook);
        }

        /// <summary>
        /// Unlike SaveToWorkbook, reading leaves OperationState and the interface state unchanged;
        /// a missing serialization sheet throws the same displayable exception.
        /// </summary>
        public void ReadFromWorkbook(Workbook p_Workbook)
        {
            Worksheet ws = Utility.GetSRASheetByName(p_Workbook, Constants.SERIALIZATION_WORKSHEET_NAME, false);
            if (ws == null)
            {
                throw new PalDisplayableException("Serialization worksheet was not found in the active workbook.");
            }

            var persistStore = new AddinPersistenceStore(m_SRAMain.Context, ws, XLNAME_ROOT);
            ReadProperties(persistStore);
        }
        /// <summary>
        /// Reads from whatever workbook is active at call time.
        /// </summary>
        public void ReadFromWorkbook()
        {
            ReadFromWorkbook(m_SRAMain.Context.ExcelApplication.ActiveWorkbook);
        }
        #endregion Model Serialization

        #region Cache/Registry Manipulation Functions
        /// <summary>
        /// Reads in a fixed order because the estimate fallbacks use the TemplateType read just
        /// before them; for example, a store holding TemplateType PercChangeFromOriginalDuration
        /// but no OptimisticValue yields -0.25.
        /// </summary>
        private void ReadProperties(PersistenceStore p_Store)
        {
            TemplateType = p_Store.ReadEnum(SETTINGID_TEMPLATETYPE, null, TaskTemplateType.PercOfOriginalDuration);
            DistributionType = p_Store.ReadEnum(SETTINGID_DISTRIBUTIONTYPE, null, TaskTemplateDistributionType.None);

            ShowParamInfo = p_Store.ReadValue(SETTINGID_SHOWPARAMINFO, null, false);
            // SkipManualDistributions falls back to true, while every other flag here falls back
            // to false.
            SkipManualDistributions = p_Store.ReadValue(SETTINGID_SKIPMANUALDISTRIBUTIONS, null, true);

            OptimisticValue = p_Store.ReadValue(SETTINGID_OPTIMISTICVALUE, null, getDefaultOptimisticValue(TemplateType));
            MostLikelyValue = p_Store.ReadValue(SETTINGID_MOSTLIKELYVALUE, null, getDefaultMostLikelyValue(TemplateType));
            PessimisticValue = p_Store.ReadValue(SETTINGID_PESSIMISTICVALUE, null, getDefaultPessimisticValue(TemplateType));
            BottomPercentile = p_Store.ReadValue(SETTINGID_BOTTOMPERCENTILE, null, getDefaultBottomPercentile());
            TopPercentile = p_Store.ReadValue(SETTINGID_TOPPERCENTILE, null, getDefaultTopPercentile());
            StandardDeviation = p_Store.ReadValue(SETTINGID_STANDARDDEVIATION, null, getDefaultStdDeviation());
            Alpha1 = p_Store.ReadValue(SETTINGID_ALPHA1, null, getDefaultAlpha1());
            Alpha2 = p_Store.ReadValue(SETTINGID_ALPHA2, null, getDefaultAlpha2());

            OutputSummaryTasks = p_Store.ReadValue(SETTINGID_OUTPUTSUMMARYTASKS, null, false);
            OutputSubTasks = p_Store.ReadValue(SETTINGID_OUTPUTSUBTASKS, null, false);
            OutputMilestoneTasks = p_Store.ReadValue(SETTINGID_OUTPUTMILESTONETASKS, null, false);

            // Each default column becomes a key set to whether its name occurs in the stored
            // string: a missing key reads the joined default list, so all are true; "Summary|ES"
            // gives true for only those two; an empty string gives all false.
            var outColsDefVal = getDefaultOutputSummaryTaskColumns();
            var outCols = p_Store.ReadValue(SETTINGID_OUTPUTSUMMARYTASKCOLUMNS, null, String.Join("|", outColsDefVal));
            m_OutputSummaryTaskColumns = new Dictionary<ColumnNames, bool>();
            foreach (var c in outColsDefVal)
            {
                m_OutputSummaryTaskColumns.Add(c, outCols.Contains(c.ToString()));
            }

            // The sub-task columns are expanded in the same way against their own default array.
            outColsDefVal = getDefaultOutputSubTaskColumns();
            outCols = p_Store.ReadValue(SETTINGID_OUTPUTSUBTASKCOLUMNS, null, String.Join("|", outColsDefVal));
            m_OutputSubTaskColumns = new Dictionary<ColumnNames, bool>();
            foreach (var c in outColsDefVal)
            {
                m_OutputSubTaskColumns.Add(c, outCols.Contains(c.ToString()));
            }

            // The milestone columns are expanded in the same way against their own default array.
            outColsDefVal = getDefaultOutputMilestoneTaskColumns();
            outCols = p_Store.ReadValue(SETTINGID_OUTPUTMILESTONETASKCOLUMNS, null, String.Join("|", outColsDefVal));
            m_OutputMilestoneTaskColumns = new Dictionary<ColumnNames, bool>();
            foreach (var c in outColsDefVal)
            {
                m_OutputMilestoneTaskColumns.Add(c, outCols.Contains(c.ToString()));
            }

            // Any previous truncation edits are dropped here on every read.
            m_TimeUnitTruncationList = getDefaultTimeUnitTruncationList();
        }
        /// <summary>
        /// Writes the same keys ReadProperties reads, so a write followed by a read through the
        /// same store gives back these values, apart from the truncation list, TruncationEnabled
        /// and the change flags.
        /// </summary>
        private void WriteProperties(PersistenceStore p_Store)
        {
            p_Store.WriteEnum(SETTINGID_TEMPLATETYPE, null, TemplateType);
            p_Store.WriteEnum(SETTINGID_DISTRIBUTIONTYPE, null, DistributionType);

            p_Store.WriteValue(SETTINGID_SHOWPARAMINFO, null, ShowParamInfo);
            p_Store.WriteValue(SETTINGID_SKIPMANUALDISTRIBUTIONS, null, SkipManualDistributions);

            p_Store.WriteValue(SETTINGID_OPTIMISTICVALUE, null, OptimisticValue);
            p_Store.WriteValue(SETTINGID_MOSTLIKELYVALUE, null, MostLikelyValue);
            p_Store.WriteValue(SETTINGID_PESSIMISTICVALUE, null, PessimisticValue);
            p_Store.WriteValue(SETTINGID_BOTTOMPERCENTILE, null, BottomPercentile);
            p_Store.WriteValue(SETTINGID_TOPPERCENTILE, null, TopPercentile);
            p_Store.WriteValue(SETTINGID_STANDARDDEVIATION, null, StandardDeviation);
            p_Store.WriteValue(SETTINGID_ALPHA1, null, Alpha1);
            p_Store.WriteValue(SETTINGID_ALPHA2, null, Alpha2);

            p_Store.WriteValue(SETTINGID_OUTPUTSUMMARYTASKS, null, OutputSummaryTasks);
            p_Store.WriteValue(SETTINGID_OUTPUTSUBTASKS, null, OutputSubTasks);
            p_Store.WriteValue(SETTINGID_OUTPUTMILESTONETASKS, null, OutputMilestoneTasks);

            // Only selected columns are joined; with none selected an empty string is stored,
            // which ReadProperties turns back into all false rather than the defaults.
            var outCols = OutputSummaryTaskColumns.Where(x => x.Value).Select(x => x.Key);
            p_Store.WriteValue(SETTINGID_OUTPUTSUMMARYTASKCOLUMNS, null, outCols == null ? "" : String.Join("|", outCols));
            outCols = OutputSubTaskColumns.Where(x => x.Value).Select(x => x.Key);
            p_Store.WriteValue(SETTINGID_OUTPUTSUBTASKCOLUMNS, null, outCols == null ? "" : String.Join("|", outCols));
            outCols = OutputMilestoneTaskColumns.Where(x => x.Value).Select(x => x.Key);
            p_Store.WriteValue(SETTINGID_OUTPUTMILESTONETASKCOLUMNS, null, outCols == null ? "" : String.Join("|", outCols));
        }

        #endregion Cache/Registry Manipulation Functions
    }

    /// <summary>
    /// A mutable pair of bounds for one time unit; entries are shared by reference between the list
    /// and callers of getTruncation.
    /// </summary>
    internal class TimeUnitTruncation
    {
        internal TimeUnitTruncation(TaskTimeUnitType p_TimeUnitType, double p_Min, double p_Max)
        {
            TimeUnitType = p_TimeUnitType;
            Minimum = p_Min;
            Maximum = p_Max;
        }
        internal TaskTimeUnitType TimeUnitType { get; set; }
        internal double Minimum { get; set; }
        internal double Maximum { get; set; }
    }
}
