using DevExpress.XtraGantt;
using Galvator.DT.XLUtil;
using Galvator.Risk.Schedule;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text.RegularExpressions;
using Excel = Microsoft.Office.Interop.Excel;

namespace Galvator.Risk.SRA
{
    internal partial class SRASchedule
    {
        #region Effective Attributes
        /// <summary>
        /// Built once on first read and cached; it reflects the workbook at that moment and is not
        /// reread while m_EffectiveTaskInputColumns stays non-null. Workbook must already be set,
        /// which happens in SRASchedule_Finalize.
        /// </summary>
        internal List<string> EffectiveTaskInputColumns
        {
            get
            {
                if (m_EffectiveTaskInputColumns == null)
                {

                    m_EffectiveTaskInputColumns = new List<string>();
                    // Every slot comes from a defined name on the ro_SRA_Main sheet, read in slot
                    // order 1 to 16, so list order follows slot number.
                    var mainSheet = Utility.GetSRASheetByName(Workbook, "ro_SRA_Main", false);
                    // An empty cell gives a null Value2 and that slot is skipped, so the list has
                    // no gaps. A number in the cell makes the string cast throw
                    // InvalidCastException.
                    string calcInputColumn = (string)(mainSheet.DefinedNameGetRange("__SRA_CalcInput1")).Value2;
                    if (calcInputColumn != null)
                    {
                        m_EffectiveTaskInputColumns.Add(calcInputColumn);
                    }

                    calcInputColumn = (string)(mainSheet.DefinedNameGetRange("__SRA_CalcInput2")).Value2;
                    if (calcInputColumn != null)
                    {
                        m_EffectiveTaskInputColumns.Add(calcInputColumn);
                    }

                    calcInputColumn = (string)(mainSheet.DefinedNameGetRange("__SRA_CalcInput3")).Value2;
                    if (calcInputColumn != null)
                    {
                        m_EffectiveTaskInputColumns.Add(calcInputColumn);
                    }

                    calcInputColumn = (string)(mainSheet.DefinedNameGetRange("__SRA_CalcInput4")).Value2;
                    if (calcInputColumn != null)
                    {
                        m_EffectiveTaskInputColumns.Add(calcInputColumn);
                    }

                    calcInputColumn = (string)(mainSheet.DefinedNameGetRange("__SRA_CalcInput5")).Value2;
                    if (calcInputColumn != null)
                    {
                        m_EffectiveTaskInputColumns.Add(calcInputColumn);
                    }

                    calcInputColumn = (string)(mainSheet.DefinedNameGetRange("__SRA_CalcInput6")).Value2;
                    if (calcInputColumn != null)
                    {
                        m_EffectiveTaskInputColumns.Add(calcInputColumn);
                    }

                    calcInputColumn = (string)(mainSheet.DefinedNameGetRange("__SRA_CalcInput7")).Value2;
                    if (calcInputColumn != null)
                    {
                        m_EffectiveTaskInputColumns.Add(calcInputColumn);
                    }
                    // Same pattern as the other slots; a duplicate column name in two slots is
                    // added twice.
                    calcInputColumn = (string)(mainSheet.DefinedNameGetRange("__SRA_CalcInput8")).Value2;
                    if (calcInputColumn != null)
                    {
                        m_EffectiveTaskInputColumns.Add(calcInputColumn);
                    }

                    calcInputColumn = (string)(mainSheet.DefinedNameGetRange("__SRA_CalcInput9")).Value2;
                    if (calcInputColumn != null)
                    {
                        m_EffectiveTaskInputColumns.Add(calcInputColumn);
                    }

                    calcInputColumn = (string)(mainSheet.DefinedNameGetRange("__SRA_CalcInput10")).Value2;
                    if (calcInputColumn != null)
                    {
                        m_EffectiveTaskInputColumns.Add(calcInputColumn);
                    }

                    calcInputColumn = (string)(mainSheet.DefinedNameGetRange("__SRA_CalcInput11")).Value2;
                    if (calcInputColumn != null)
                    {
                        m_EffectiveTaskInputColumns.Add(calcInputColumn);
                    }

                    calcInputColumn = (string)(mainSheet.DefinedNameGetRange("__SRA_CalcInput12")).Value2;
                    if (calcInputColumn != null)
                    {
                        m_EffectiveTaskInputColumns.Add(calcInputColumn);
                    }

                    calcInputColumn = (string)(mainSheet.DefinedNameGetRange("__SRA_CalcInput13")).Value2;
                    if (calcInputColumn != null)
                    {
                        m_EffectiveTaskInputColumns.Add(calcInputColumn);
                    }

                    calcInputColumn = (string)(mainSheet.DefinedNameGetRange("__SRA_CalcInput14")).Value2;
                    if (calcInputColumn != null)
                    {
                        m_EffectiveTaskInputColumns.Add(calcInputColumn);
                    }

                    calcInputColumn = (string)(mainSheet.DefinedNameGetRange("__SRA_CalcInput15")).Value2;
                    if (calcInputColumn != null)
                    {
                        m_EffectiveTaskInputColumns.Add(calcInputColumn);
                    }

                    calcInputColumn = (string)(mainSheet.DefinedNameGetRange("__SRA_CalcInput16")).Value2;
                    if (calcInputColumn != null)
                    {
                        m_EffectiveTaskInputColumns.Add(calcInputColumn);
                    }
                }

                return m_EffectiveTaskInputColumns;
            }
        }

        /// <summary>
        /// Starts as an empty list on first read, and the same instance is returned from then on.
        /// </summary>
        internal List<string> EffectiveResourceOutputColumns
        {
            get
            {
                if (m_EffectiveResourceOutputColumns == null)
                {
                    m_EffectiveResourceOutputColumns = new List<string>();
                }
                return m_EffectiveResourceOutputColumns;
            }
        }

        /// <summary>
        /// Starts as an empty list on first read, and the same instance is returned from then on.
        /// </summary>
        internal List<string> EffectiveResourceInputColumns
        {
            get
            {
                if (m_EffectiveResourceInputColumns == null)
                {
                    m_EffectiveResourceInputColumns = new List<string>();
                }
                return m_EffectiveResourceInputColumns;
            }

        }
        #endregion //Effective Input and Output attributes

        #region Display Attributes

        /// <summary>
        /// Template settings for the currently opened workbook
        /// </summary>
        internal TaskColumn[] TaskTemplateFields { get { return Settings.TaskTableSettings.Columns.Where(x => x.Visible == true).ToArray(); } }

        /// <summary>
        /// Current iteration of the simulation being viewed
        /// </summary>
        internal int CurrentIteration { get; set; } = 0;

        /// <summary>
        /// Current simulation being viewed
        /// </summary>
        internal int CurrentSimulation { get; set; } = 0;

        /// <summary>
        /// Range representing the project duration in the Excel spreadsheet
        /// </summary>
        internal Excel.Range DurationRange { get; set; } = null;
        #endregion//Display Attributes

        /// <summary>
        /// List of best fit schedule input columns
        /// </summary>
        internal List<string> TaskInputColumns { get; set; } = null;

        /// <summary>
        /// List of best fit schedule output columns
        /// </summary>
        internal List<string> TaskOutputColumns { get; set; } = null;

        /// <summary>
        /// List of defined names input attributes
        /// </summary>
        internal List<string> ResourceInputColumns { get; set; } = null;

        /// <summary>
        /// List of defined names output attributes
        /// </summary>
        internal List<string> ResourceOutputColumns { get; set; } = null;

        /// <summary>
        /// Contains the dependency source
        /// </summary>
        public DataTable DependencySource { get; set; } = null;

        /// <summary>
        /// Statistics of the underlying schedule
        /// </summary>
        public ScheduleStatistics ScheduleStatistics => Schedule.ScheduleStatistics;

        /// <summary>
        /// Constructor to read schedule from workbook or file
        /// </summary>
        /// <param name="p_SRAMain">SRA Main object</param>
        /// <param name="p_ScheduleLocation">Location of the schedule</param>
        /// <param name="p_UniqueKey">Unique key defining the aspose schedule</param>
        /// <param name="p_IsNewModel">If the model is new</param>
        /// <param name="p_Workbook">Workbook the settings are read from</param>
        internal SRASchedule(SRAMain p_SRAMain, string p_ScheduleLocation, string p_UniqueKey, bool p_IsNewModel, Excel.Workbook p_Workbook) :
            this(p_SRAMain, Utility.GetCurrentSRASettings(p_SRAMain, p_IsNewModel), new SRAImportSettings(p_SRAMain, p_ScheduleLocation), p_UniqueKey)
        {
            // Runs after the chained constructor, so the settings it created are overwritten by
            // the workbook values before anything else uses them.
            Settings.ReadFromWorkbook(p_Workbook, true, true, true);
            ImportSettings.ReadFromWorkbook(p_Workbook);
        }

        /// <summary>
        /// Constructor to read schedule from workbook or file
        /// </summary>
        /// <param name="p_SRAMain">SRA Main object</param>
        /// <param name="p_SRASettings">SRA settings</param>
        /// <param name="p_SRAImportSettings">Import settings</param>
        internal SRASchedule(SRAMain p_SRAMain, SRASettings p_SRASettings, SRAImportSettings p_SRAImportSettings) :
            this(p_SRAMain, p_SRASettings, p_SRAImportSettings, Regex.Replace(Convert.ToBase64String(Guid.NewGuid().ToByteArray()), "[/+=]", ""))
        { }

        /// <summary>
        /// Constructor with an explicit unique key
        /// </summary>
        /// <param name="p_SRAMain">SRA Main object</param>
        /// <param name="p_SRASettings">SRA settings</param>
        /// <param name="p_SRAImportSettings">Import settings</param>
        /// <param name="p_UniqueKey">Unique key defining the aspose schedule</param>
        internal SRASchedule(SRAMain p_SRAMain, SRASettings p_SRASettings, SRAImportSettings p_SRAImportSettings, string p_UniqueKey)
        {
            // Checked first, so a bad key fails before any settings or schedule state is assigned.
            if (string.IsNullOrEmpty(p_UniqueKey))
            { throw new ArgumentException("UniqueKey"); }

            // Settings and ImportSettings must be set before the AsposeSchedule is built below,
            // because it is handed the TempFileLocation and the SettingsAttributeRetrieval
            // callback that reads Settings.
            Settings = p_SRASettings ?? throw new ArgumentException("SRASettings");
            ImportSettings = p_SRAImportSettings ?? throw new ArgumentException("SRAImportSettings");
            m_SRAMain = p_SRAMain ?? throw new ArgumentException("SRAMain");

            UniqueKey = p_UniqueKey;

            // The schedule receives callbacks into this object rather than copies of the values,
            // so later changes to Settings are seen when it calls back.
            Schedule = new AsposeSchedule(
                Context,
                ImportSettings.TempFileLocation,
                GetProbabilisticData,
                LocalizeWorkContourType,
                Utility.DebugLogCallback,
                SettingsAttributeRetrieval
                );
        }

        /// <summary>
        /// Retrieves SRA settings based on the bool given
        /// </summary>
        /// <param name="p_SettingsAttribute">Attribute to grab</param>
        /// <returns>corresponding value</returns>
        internal bool SettingsAttributeRetrieval(SettingsAttribute p_SettingsAttribute)
        {
            // Any attribute not listed here is reported as enabled.
            switch (p_SettingsAttribute)
            {
                case SettingsAttribute.UsePercentComplete: return Settings.UsePercentComplete;
                case SettingsAttribute.CalculateTaskCost: return Settings.CalculateTaskCost;
                case SettingsAttribute.CalculateCriticalPath: return Settings.CalculateCriticalPath;
                // A new SettingsAttribute value is therefore on by default until a case is added.
                default: return true;
            }
        }

        /// <summary>
        /// Finalizes the imported schedule for the given workbook,
        /// then builds the dependency source and sets up the column attributes
        /// </summary>
        /// <param name="p_Workbook">Excel workbook containing the model</param>
        /// <param name="p_UniqueKey">Unique key defining the aspose schedule</param>
        /// <param name="p_MaxCountDelegate">Delegate for the maximum progress count</param>
        /// <param name="p_CurrentCountDelegate">Delegate for the current progress count</param>
        /// <param name="p_TextDelegate">Delegate for the progress text we display</param>
        /// <param name="p_GetCanceledDelegate">Delegate for whether the bar was cancelled or not</param>
        /// <param name="p_IsNewModel">If the model is new</param>
        internal void SRASchedule_Finalize(
            Excel.Workbook p_Workbook,
            string p_UniqueKey,
            UpdateProgressCountDelegate p_MaxCountDelegate = null,
            UpdateProgressCountDelegate p_CurrentCountDelegate = null,
            UpdateProgressTextDelegate p_TextDelegate = null,
            GetProgressCancelledDelegate p_GetCanceledDelegate = null,
            bool p_IsNewModel = true
            )
        {
            // Assigned before the schedule is finalized, so anything reading Workbook during or
            // after this call, such as EffectiveTaskInputColumns, has it.
            Workbook = p_Workbook ?? throw new ArgumentException("Workbook");

            // The workbook is passed by ref, but this object keeps the reference it took in the
            // previous step.
            Schedule.AsposeSchedule_Finalize(
                ref p_Workbook,
                p_UniqueKey,
                ImportSettings.TaskTimeUnitType,
                ImportSettings.TempFileLocation,
                SRAMain.WillMultiThreadCalcBeUsed(Context),
                Utility.ReconstituteScheduleFile,
                SettingsAttributeRetrieval,
                Utility.TimeUnitLocalizerWrapper,
                Utility.LocalizePredecessorDisplayWrapper,
                p_MaxCountDelegate,
                p_CurrentCountDelegate,
                p_TextDelegate,
                p_GetCanceledDelegate,
                p_IsNewModel,
                ImportSettings.TempFileLocation
                );

            //Compute the dependency source
            DependencySource = GetDependencySource(Schedule.DependencySource, p_MaxCountDelegate, p_CurrentCountDelegate, p_TextDelegate, p_GetCanceledDelegate);
            // Runs even when the dependency step was cancelled, in which case DependencySource is
            // null.
            SetupColumnAttributes();
        }

        /// <summary>
        /// Converts the dependency source table from the Aspose table to the DevExpress table
        /// </summary>
        /// <param name="p_AsposeDependencySource">Dependency source from the Aspose table</param>
        /// <param name="p_MaxCountDelegate">Delegate for the maximum progress count</param>
        /// <param name="p_CurrentCountDelegate">Delegate for the current progress count</param>
        /// <param name="p_TextDelegate">Delegate for the progress text we display</param>
        /// <param name="p_GetCanceledDelegate">Delegate for whether the bar was cancelled or not</param>
        /// <returns>The converted dependency table, or null if cancelled</returns>
        private DataTable GetDependencySource(
            DataTable p_AsposeDependencySource,
            UpdateProgressCountDelegate p_MaxCountDelegate,
            UpdateProgressCountDelegate p_CurrentCountDelegate,
            UpdateProgressTextDelegate p_TextDelegate,
            GetProgressCancelledDelegate p_GetCanceledDelegate)
        {
            // Progress is reported about every hundredth of the task count. For example, 250 tasks
            // give 2, so every 2nd row reports; 50 tasks give 0, which is replaced by 50, so only
            // row 0 reports.
            int numTimesToUpdate = Schedule.Tasks.Count / 100;
            if (numTimesToUpdate == 0)
                numTimesToUpdate = Schedule.Tasks.Count;

            int count = 0;

            // The maximum is the number of dependency rows, while the reporting interval is based
            // on the task count.
            if (p_MaxCountDelegate != null)
                p_MaxCountDelegate(p_AsposeDependencySource.Rows.Count);

            if (p_TextDelegate != null)
                p_TextDelegate("Gathering_Dependency_Information");

            // Columns are positional in the source rows: 0 is the predecessor, 1 the successor, 2
            // the type as an int and 3 the lag.
            DataTable _DependencySource = new DataTable();
            DataColumn predecessorColumn = new DataColumn("PredecessorID", typeof(int));
            DataColumn successorColumn = new DataColumn("SuccessorID", typeof(int));
            DataColumn dependencyTypeColumn = new DataColumn("DependencyType", typeof(DependencyType));
            DataColumn timelagColumn = new DataColumn("TimeLag", typeof(TimeSpan));
            _DependencySource.Columns.AddRange(new DataColumn[] { predecessorColumn, successorColumn, dependencyTypeColumn, timelagColumn });
            foreach (DataRow row in p_AsposeDependencySource.Rows)
            {
                // The cast requires column 2 to hold a boxed int; any other stored type throws.
                var converted_DependencyType = ConvertDependencyType((int)row[2]);

                // Rows whose type does not convert are dropped from the output, and they never
                // report progress or check for cancel.
                if (converted_DependencyType != null)
                {
                    _DependencySource.Rows.Add(row[0], row[1], converted_DependencyType, row[3]);
                    // Cancel is polled only at report points, so up to one interval of rows is
                    // added after a request before it takes effect.
                    if (count % numTimesToUpdate == 0)
                    {
                        if (p_CurrentCountDelegate != null)
                            p_CurrentCountDelegate(count);

                        //Check if we canceled
                        if (p_GetCanceledDelegate != null && p_GetCanceledDelegate())
                        {
                            // Return NULL indicating a cancel.
                            // The caller will need to rollback any model updates.
                            return null;
                        }
                    }
                }
                // Counts every source row, including dropped ones, so reported progress tracks
                // rows read rather than rows added.
                count++;
            }
            // The new table has the column names and types the DevExpress dependency mapping
            // expects; lags are stored as TimeSpan.
            return _DependencySource;
        }
    }
}
