namespace Galvator.Risk.SRA {
    using System;
    using System.Linq;
    using System.Reflection;
    using System.Windows.Forms;
    using Microsoft.Office.Core;
    using Microsoft.Office.Interop.Excel;
    using Galvator.DT.Core;
    using Galvator.DT.XLUtil;
    using Galvator.Risk.Main;
    using Galvator.Risk.Schedule;
    using Logger = Galvator.DT.Core.DebugLog;

    internal static partial class Utility {

        /// <summary>
        /// <para>Returns an Excel Range, which consists of the selected columns and rows as defined by p_Settings.SelectedColumns and p_Settings.Rows, 
        /// from the Range of cells given as an argument. Typically p_Range is the results of a call like:</para>
        /// <para>Range range = p_excelApplication.Range["Task_"];</para>
        /// <para>and the result of this call is some or all of the cells contained in a Range with the Name tag "Task_"</para>
        /// </summary>
        /// <param name="p_Settings"></param>
        /// <param name="p_sraSchedule"></param>
        /// <param name="p_Range"></param>
        /// <seealso cref="CopySettings.SelectedColumns"/>
        /// <seealso cref="CopySettings.Rows"/>
        /// <returns></returns>
        internal static Range GetSelectedRange(CopySettings p_Settings, SRASchedule p_sraSchedule, Range p_Range) {
            if (p_sraSchedule == null) {
                throw new ArgumentNullException("p_sraSchedule");
            }
            if (p_Range == null) {
                throw new ArgumentNullException("p_Range");
            }

            var context = p_sraSchedule.Context;
            Range result = null;
            
            foreach (TaskColumn queryColumn in p_sraSchedule.TaskTemplateFields) {
                // Only columns chosen in the settings contribute cells. A selected column that is
                // absent from the worksheet raises a displayable error instead of being skipped.
                if (!p_Settings.getColumnSelected(queryColumn)) {
                    continue;
                }
                
                Range column_range = queryColumn.GetXLRange(p_Range.Worksheet);
                if (column_range == null) {
                    throw new PalDisplayableException(
                        LocalizeMessage(context, "MissingColumnX", queryColumn.Name()));
                }

                // The row span comes from the column's own range rather than from p_Range, so the
                // selection may start above or below the task rows.
                int firstRow = column_range.Rows[1].Row;
                int lastRow = firstRow + column_range.Rows.Count - 1;

                // Rows outside the column's own span are skipped; rows above it are skipped and
                // the first row below it ends the scan, which relies on the selection rows being
                // visited top to bottom.
                foreach (Range row in p_Range.Cells.Rows) {
                    int rowNumber = row.Row;
                    if (rowNumber < firstRow) {
                        continue;
                    }
                    if (rowNumber > lastRow) {
                        break;
                    }

                    // The row's offset from the column's first row is both the zero-based index
                    // into Schedule.Tasks and, plus one, the one-based cell index within
                    // column_range. For example, if the column starts on row 5, then sheet row 7
                    // gives arrayIndex 2, task Tasks[2] and cell column_range[3].
                    int arrayIndex = rowNumber - firstRow;

                    ITask task = p_sraSchedule.Schedule.Tasks[arrayIndex];

                    if (p_Settings.SkipSummaryTasks && task.IsSummary) {
                        continue;
                    }

                    if (p_Settings.SkipMilestoneTasks && task.IsMilestone) {
                        continue;
                    }
                    Range to_union = column_range[arrayIndex + 1];

                    // The result grows one cell at a time. It stays null if no column is selected
                    // or no selected row passes the filters, so callers must handle a null result.
                    result = XLRange.Union(result, to_union);
                }
            }
            return result;
        }

        /// <summary>
        /// Sets various SRA settings, such as too ensure the required columns are displayed, the task distributions are output, etc.
        /// </summary>
        /// <param name="p_sraSchedule"></param>
        internal static void CleanupSRAModel(SRASchedule p_sraSchedule) {
            if (p_sraSchedule == null) {
                throw new ArgumentNullException("p_sraSchedule");
            }

            RiskContext context = p_sraSchedule.Context;
            Worksheet worksheet = p_sraSchedule.Settings.TaskTemplateWS.ws;

            InterfaceState interfaceState = null;
            try {
                // The interface state is captured before any change and is restored in finally,
                // even when an error is swallowed below.
                interfaceState = XLApplication.SetInterfaceState(
                    context.ExcelApplication, LocalizeExcelStatus(context, "UpdatingModel"));

                // The sheet is unprotected first so that the template updates and validation
                // deletes below can write to it.
                if (XLWorksheet.IsProtectedFromChangesViaCode(worksheet)) {
                    p_sraSchedule.Context.ProtectedSheetManager.UnprotectSheet(worksheet);
                }

                TaskTemplateSettings taskTemplateSettings = p_sraSchedule.Settings.TaskTemplateSettings;
                taskTemplateSettings.DistributionTypeChanged = true;
                taskTemplateSettings.SkipManualDistributions = true;
                taskTemplateSettings.OutputMilestoneTasks = true;
                taskTemplateSettings.OutputSummaryTasks = true;
                taskTemplateSettings.OutputSubTasks = true;

                // Keys are copied to an array because assigning through the indexer while
                // enumerating the live key collection would invalidate the enumerator.
                foreach (ColumnNames columnName in
                    taskTemplateSettings.OutputSummaryTaskColumns.Keys.ToArray()) {
                    taskTemplateSettings.OutputSummaryTaskColumns[columnName] = true;
                }

                foreach (ColumnNames columnName in 
                    taskTemplateSettings.OutputSubTaskColumns.Keys.ToArray()) {
                    taskTemplateSettings.OutputSubTaskColumns[columnName] = true;
                }

                foreach (ColumnNames columnName in 
                    taskTemplateSettings.OutputMilestoneTaskColumns.Keys.ToArray()) {
                    taskTemplateSettings.OutputMilestoneTaskColumns[columnName] = true;
                }

                // The template cells are refreshed only after all the output flags are set, so the
                // update reflects the new settings.
                p_sraSchedule.UpdateTemplateCells(false);

                RemoveReferenceName(p_sraSchedule, "UsePercentComplete");

                foreach (TaskColumn taskColumn in p_sraSchedule.Settings.TaskTableSettings.Columns) {
                    switch (taskColumn.ColumnName) {
                        case ColumnNames.EarlyFinish:
                        case ColumnNames.EarlyStart:
                        case ColumnNames.LateFinish:
                        case ColumnNames.LateStart:
                        case ColumnNames.CriticalPath:
                        case ColumnNames.FreeFloatDays:                        
                        case ColumnNames.TotalFloatDays:                
                        case ColumnNames.HammockWbsStartDateFrom:
                        case ColumnNames.HammockWbsFinishDateFrom:
                        case ColumnNames.HammockWbsStartDateTo:
                        case ColumnNames.HammockWbsFinishDateTo:
                        case ColumnNames.CalculationIndex:
                            // The reference name for each schedule-calculated column is removed in
                            // both variants selected by the boolean.
                            RemoveReferenceName(p_sraSchedule, taskColumn.ColumnName, true);
                            RemoveReferenceName(p_sraSchedule, taskColumn.ColumnName, false);
                            break;
                        case ColumnNames.Custom:
                            if (((CustomTaskColumn)taskColumn).CustomTaskColumnName == CustomTaskColumnNames.Distribution) {
                                Range distroRange = taskColumn.GetXLRange(worksheet);
                                if (distroRange != null) {
                                    // Only the data validation is removed from the distribution
                                    // column; the cell values stay in place.
                                    distroRange.Validation.Delete();
                                }
                            }
                            break;
                    }
                }
            }
            catch (Exception ex) {
                string message = 
                    string.Format("SRA - {0} failed due to error: {1}", MethodBase.GetCurrentMethod().Name, ex.Message);
                context.DebugLog.WriteText(message);

                // Only displayable errors propagate. Any other failure is logged and swallowed, so
                // the caller cannot tell whether cleanup finished.
                if (ex is PalDisplayableException) {
                    throw;
                }
            }
            finally {
                if (interfaceState != null) {
                    interfaceState.Restore(context.ExcelApplication);
                }
            }
        }

        #region Helper Functions
        /// <summary>
        /// Renumbers the tasks starting at the top (regardless of whether the TaskID_<#> name is on the first row or not).
        /// Note: This assumes the tasks will be enumerated in order.
        /// </summary>
        /// <param name="p_sraSchedule">The schedule object to update</param>
        internal static void UpdateTaskID(SRASchedule p_sraSchedule) {

            if (p_sraSchedule == null) {
                throw new ArgumentNullException("p_sraSchedule");
            }

            Range idRange = GetRangeByColumnName(
                p_sraSchedule.Settings.TaskTemplateWS.ws, ColumnNames.ID, CalculationType.Values);
            // A template without an ID column has no numbers to renew.
            if (idRange == null) return;
            object rawValues = idRange.Value2;
            Array values = rawValues as Array;
            if (values == null) {
                // A single-cell range returns a scalar, so it is wrapped in a one-based 1x1 array.
                values = Array.CreateInstance(typeof(object), new[] { 1, 1 }, new[] { 1, 1 });
                values.SetValue(rawValues, 1, 1);
            }

            int i = 1;
            foreach (ITask task in p_sraSchedule.Schedule.Tasks) {
                // Value2 of a multi-cell range is a one-based two-dimensional array, so task i
                // goes to row i, column 1. This assumes the ID range has at least as many rows as
                // there are tasks.
                values.SetValue(task.ID, i, 1);
                ++i;
            }

            // The whole array is written back in one assignment rather than cell by cell.
            idRange.Value2 = values;
        }
        #endregion
        
        

        /// <summary>
        /// Builds a format string of the type used for the SRA display general option templates for display of dates, etc.
        /// </summary>
        /// <param name="p_sraSchedule"></param>
        /// <param name="p_Type"></param>
        /// <returns></returns>
        internal static string GetFormatByEnumType<T>(SRASchedule p_sraSchedule, T p_Type) where T: Enum {
            if (p_sraSchedule == null) {
                throw new ArgumentNullException("p_sraSchedule");
            }

            string description = LocalizeEnumType(p_sraSchedule, p_Type);

            // The result is a conditional number format that shows the localized description when
            // the cell equals the enum's integer value and shows General otherwise. For example, a
            // value of 2 with the description "Fixed" gives [=2]"Fixed";General.
            return string.Format("[={0}]\"{1}\";General", Convert.ToInt32(p_Type), description);
        }

        #region Descriptions and their inverses
        
    	    /// <summary>
        /// Determines the language selected in the template differs the what is defined in the workbook
        /// </summary>
        /// <returns>Returns true if the language has changed.</returns>
        internal static bool CheckIfImportLanguageChanged(SRASchedule p_sraSchedule) {
            if (p_sraSchedule == null) {
                throw new ArgumentNullException("p_sraSchedule");

            }

            // The import settings are read fresh from the workbook and compared with the in-memory
            // settings, so the two language values can differ only if the workbook was saved with
            // another language.
            SRAImportSettings import = new SRAImportSettings(p_sraSchedule.m_SRAMain, p_sraSchedule.ImportSettings.FileLocation);
            import.ReadFromWorkbook(p_sraSchedule.Workbook);
            return (import.Language != p_sraSchedule.ImportSettings.Language);
        }

        /// <summary>
        /// Sets the format of all rows for the SRA model or the included rows from a selected range.
        /// </summary>
        /// <param name="p_sraSchedule">Contains the TaskModel and task details for formatting.</param>
        /// <param name="p_Range">Optional: A template range row the must be intersected with the values of the TaskModel.</param>
        internal static void SetFormatByRows(SRASchedule p_sraSchedule, Range p_Range = null){

            if (p_sraSchedule == null) {
                throw new ArgumentNullException("p_sraSchedule");
            }

            Range template_range = p_sraSchedule.TemplateRange;
            
            int offset = template_range.Rows[1].Row;

            if (p_Range != null) {            
                Range intersection = XLRange.Intersect(template_range, p_Range);
                // A range that does not touch the template rows leaves every row unchanged.
                if (intersection == null) {
                    return;
                }
                template_range = intersection;
            }
            int maxOutlineLevel = p_sraSchedule.Settings.TaskTableSettings.MaxRowGroupLevel;
            bool showProjectSummaryTask = p_sraSchedule.Schedule.ShowProjectSummaryTask;
            foreach (Range row in template_range.Rows) {
                // The offset is taken from the full template range before any intersection, so
                // after narrowing to p_Range each row still maps to its task by its distance from
                // the first template row.
                int index = row.Row - offset;
                ITask task = p_sraSchedule.Schedule.Tasks[index];
                SetFormatByRow(row, task, maxOutlineLevel, showProjectSummaryTask);
            }
        }

        /// <summary>
        /// Sets the index level format based on the summary level of a task.
        /// </summary>
        /// <param name="p_Row"></param>
        /// <param name="p_Task">Based on the summary level of task</param>
        /// <param name="p_MaxOutlineLevel">Maximum outline level</param>
        /// <param name="p_ShowProjectSummaryTask">Whether or not the project summary task is shown</param>
        internal static void SetFormatByRow(Range p_Row, ITask p_Task, int p_MaxOutlineLevel, bool p_ShowProjectSummaryTask) {
            if (p_Row == null) {
                throw new ArgumentNullException("p_Row");
            }
            if (p_Task == null) {
                throw new ArgumentNullException("p_Task");
            }
            // The outline level is shifted down by one when the project summary task is shown and
            // is capped at one above the configured maximum. For example, outline level 3 with the
            // summary shown and a maximum of 2 gives min(4, 3) = 3.
            int excelLevel = Math.Min(p_Task.OutlineLevel + (p_ShowProjectSummaryTask ? 1 : 0), p_MaxOutlineLevel + 1);
            // The level is written only when it differs, which avoids a change to the row when it
            // already matches.
            if (excelLevel != p_Row.EntireRow.OutlineLevel) {
                p_Row.EntireRow.OutlineLevel = excelLevel;
            }
        }

        internal static string GetFormatAccounting(ISchedule p_Schedule) {
            if (p_Schedule == null) {
                throw new ArgumentNullException("p_Schedule");
            }
            string currencyCode = p_Schedule.CurrencySymbol;
            // Known symbols get a locale tag appended to form an Excel currency code such as
            // $-en-US. Any other symbol is used bare inside the brackets.
            switch (currencyCode) {
                case "$":
                    currencyCode += "-en-US";
                    break;
                case "£":
                    currencyCode += "-en-GB";
                    break;
                case "€":
                    currencyCode += "-x-euro1";
                    break;
                case "¥":
                    currencyCode += "-zh-CN";
                    break;
                case "₩":
                    currencyCode += "-ko-KR";
                    break;
                case "₹":
                    currencyCode += "-en-IN";
                    break;
                case "₽":
                    currencyCode += "-ru-RU";
                    break;
            }
            // The four sections of the format cover positive values, negative values in
            // parentheses, zero shown as a dash, and text.
            return string.Format("_([${0}]* #,##0.00_);_([${0}]* (#,##0.00);_([${0}]* \"-\"??_);_(@_)", currencyCode);
        }

        internal static void SetFormulaScheduleResults(Range p_Column, string p_OutputField) {
            p_Column.FormulaArray = "=RiskGetScheduleResults(ro_SRA_Main!__SRA_CalcResults,ro_SRA_Main!__SRA_" + p_OutputField + ")";
        }

        /// <summary>
        /// Fills the Statistics Worksheet with 4 mean values per task: the mean start date, the mean finish date, the mean critical path, and the mean duration.
        /// </summary>
        /// <param name="p_sraSchedule"></param>
        internal static void GenerateStatisticsWorksheet(SRASchedule p_sraSchedule) {
            Worksheet modelWS = p_sraSchedule.Settings.TaskInternalWS.ws;
            string startDateColumn = GetExcelColumnName(GetRangeByColumnName(modelWS, ColumnNames.EarlyStart, CalculationType.Statistics).Column);
            string finishDateColumn = GetExcelColumnName(GetRangeByColumnName(modelWS, ColumnNames.EarlyFinish, CalculationType.Statistics).Column);
            string criticalPathColumn = GetExcelColumnName(GetRangeByColumnName(modelWS, ColumnNames.CriticalPath, CalculationType.Statistics).Column);
            string durationColumn = GetExcelColumnName(GetRangeByColumnName(modelWS, ColumnNames.Duration, CalculationType.Statistics).Column);

            Range statisticsHeader = p_sraSchedule.Settings.TaskStatisticsWS.Range["A1", "D1"];
            statisticsHeader.Cells[1].Value2 = "Start Date";
            statisticsHeader.Cells[2].Value2 = "Finish Date";
            statisticsHeader.Cells[3].Value2 = "Critical Path";
            statisticsHeader.Cells[4].Value2 = "Duration";

            // Each output column spans rows 2 to Count + 1, one cell per task below the header row
            // written above.
            Range startDatesLoc = CreateAndNameRangeForLocation(p_sraSchedule.Settings.TaskStatisticsWS, "A2", string.Format("A{0}", p_sraSchedule.Schedule.Tasks.Count + 1), "StatisticsStartDate");
            Range finishDatesLoc = CreateAndNameRangeForLocation(p_sraSchedule.Settings.TaskStatisticsWS, "B2", string.Format("B{0}", p_sraSchedule.Schedule.Tasks.Count + 1), "StatisticsFinishDate");
            Range criticalPathLoc = CreateAndNameRangeForLocation(p_sraSchedule.Settings.TaskStatisticsWS, "C2", string.Format("C{0}", p_sraSchedule.Schedule.Tasks.Count + 1), "StatisticsCriticalPath");
            Range durationLoc = CreateAndNameRangeForLocation(p_sraSchedule.Settings.TaskStatisticsWS, "D2", string.Format("D{0}", p_sraSchedule.Schedule.Tasks.Count + 1), "StatisticsDuration");

            // With a single task, Value2 of a one-cell range is a scalar rather than an array, so
            // the formula is written directly. Model row 2 holds the first task, which is why the
            // row index is offset by one in the loop below.
            if (p_sraSchedule.Schedule.Tasks.Count == 1) { //special case for one task
                startDatesLoc.Value = string.Format("=RiskMean(ro_SRA_Model!{0}{1})", startDateColumn, 2);
                finishDatesLoc.Value = string.Format("=RiskMean(ro_SRA_Model!{0}{1})", finishDateColumn, 2);
                criticalPathLoc.Value = string.Format("=RiskMean(ro_SRA_Model!{0}{1})", criticalPathColumn, 2);
                durationLoc.Value = string.Format("=RiskMean(ro_SRA_Model!{0}{1})", durationColumn, 2);
            }
            else { //for 2 or more tasks loop through a create a formula for each row to output the mean specified.
                Array arrStartDates = startDatesLoc.Value2;
                Array arrFinishDates = finishDatesLoc.Value2;
                Array arrCriticalPath = criticalPathLoc.Value2;
                Array arrDuration = durationLoc.Value2;

                // Loop index i is both the one-based array row and task i; its model-sheet row is
                // i + 1 because row 1 is the header.
                for (int i = 1; i < p_sraSchedule.Schedule.Tasks.Count+1; i++)
                {
                    arrStartDates.SetValue(string.Format("=RiskMean(ro_SRA_Model!{0}{1})", startDateColumn, i + 1), i, 1);
                    arrFinishDates.SetValue(string.Format("=RiskMean(ro_SRA_Model!{0}{1})", finishDateColumn, i + 1), i, 1);
                    arrCriticalPath.SetValue(string.Format("=RiskMean(ro_SRA_Model!{0}{1})", criticalPathColumn, i + 1), i, 1);
                    arrDuration.SetValue(string.Format("=RiskMean(ro_SRA_Model!{0}{1})", durationColumn, i + 1), i, 1);
                }

                startDatesLoc.Value2 = arrStartDates;
                finishDatesLoc.Value2 = arrFinishDates;
                criticalPathLoc.Value2 = arrCriticalPath;
                durationLoc.Value2 = arrDuration;
            }
        }

        /// <summary>
        /// Creates an SRA Sheet with the specified name.
        /// </summary>
        /// <param name="p_Context"></param>
        /// <param name="p_Workbook"></param>
        /// <param name="p_InternalSheetName"> </param>
        /// <param name="p_Visible"> </param>
        /// <returns></returns>
        internal static Worksheet CreateSRASheetByName(RiskContext p_Context, Workbook p_Workbook, string p_InternalSheetName, XlSheetVisibility p_Visible) {
            if (p_Context == null) {
                throw new ArgumentNullException("p_Context");
            }

            if (p_Workbook == null) {
                throw new ArgumentNullException("p_Workbook");
            }

            if (p_InternalSheetName == null) {
                throw new ArgumentNullException("p_IntenalSheetName");
            }

            // GetSRASheetByName must return null
            if (GetSRASheetByName(p_Workbook, p_InternalSheetName) != null) {
                throw new ArgumentException("p_IntenalSheetName must be unique.");
            }
            // Names that already begin with ro_SRA_ are used as the visible sheet name. All other
            // names are looked up as localized text keyed by "SheetName_" plus the internal name.
            string publicSheetName = p_InternalSheetName.StartsWith("ro_SRA_") ? p_InternalSheetName : LocalizeMiscTex(p_Context, "SheetName_" + p_InternalSheetName);

            Worksheet result = XLWorksheet.Create(p_Workbook);
            // The visible name is made unique, since it may collide with a user sheet. The
            // internal name is stored separately in __SRA_Sheet, which is how the sheet can be
            // identified later.
            result.Name = XLWorksheet.GenerateUniqueName(p_Workbook, publicSheetName);
            result.Visible = p_Visible;
            // Don't set NotStored = true as it may prevent Excel recalculating this
            // reference name and may cause incorrect results.
            XLWorksheet.DefinedNameSetStringValue(result, "__SRA_Sheet", p_InternalSheetName);
            return result;
        }

        /// <summary>
        /// Deletes an SRA Sheet with the specified name.
        /// </summary>
        /// <param name="p_Workbook"></param>
        /// <param name="p_InternalSheetName"> </param>
        /// <param name="p_IgnoreIdentifier"> </param>
        internal static void DeleteSRASheetByName(Workbook p_Workbook, string p_InternalSheetName, bool p_IgnoreIdentifier = false) {
            if (p_Workbook == null) {
                throw new ArgumentNullException("p_Workbook");
            }

            if (p_InternalSheetName == null) {
                throw new ArgumentNullException("p_IntenalSheetName");
            }

            // Deletion is best effort: any error while finding or deleting the sheet is swallowed,
            // so the method never throws after its argument checks.
            try {
                Worksheet sraWS = GetSRASheetByName(p_Workbook, p_InternalSheetName, p_IgnoreIdentifier);
                if (sraWS != null) {
                    XLWorksheet.DeleteSilently(sraWS);
                }
            }
            catch{
                // intentionally empty.
            }
        }

        #endregion Helper Functions

    }
}
