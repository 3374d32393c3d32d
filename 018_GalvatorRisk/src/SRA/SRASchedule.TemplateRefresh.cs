/*
 * Rebuilds the task template worksheet of an SRA model so that each task row carries the
 * distribution, parameter, output and sensitivity formulas that the current task template settings
 * call for, or resets those cells when clearing. UpdateTemplateCells reads the formulas of the
 * whole template range into one two-dimensional array. It then walks every column the settings
 * need, or every column that overlaps a given range, and for each task row picks a value and a
 * lock state from the task's kind, its active flag and its distribution type. New values go into
 * the array, while cell locking, formatting, distribution comments and input links to the internal
 * worksheet are applied cell by cell as the loop runs. The array is written back in one call at
 * the end, and the finally block restores sheet protection and the Excel interface state whatever
 * the outcome.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using Core = Galvator.DT.Core;
using CoreUI = Galvator.DT.CoreUI;
using DevExpress.XtraTreeList;
using DevExpress.XtraTreeList.Columns;
using DevExpress.XtraBars;
using Galvator.Risk.Main;
using Galvator.Risk.Reporting;
using Galvator.Risk.Schedule;
using Excel = Microsoft.Office.Interop.Excel;
using SpecialCells = Microsoft.Office.Interop.Excel.XlCellType;
using Microsoft.CSharp.RuntimeBinder;
using DevExpress.XtraGantt;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraReports.UI;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Grid;
using Galvator.DT.Native;
using Galvator.DT.ParseExcelFormula;
using Galvator.DT.Reporting;
using Galvator.DT.Simulation;
using Galvator.DT.XLUtil;
using Galvator.DT.CoreUI;
using DevExpress.XtraTreeList.Menu;

namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Internal class SRASchedule
    /// </summary>
    internal partial class SRASchedule
    {
        /// <summary>UpdateTemplateCells</summary>
        /// <param name="p_Clear">bool</param>
        /// <param name="p_Range">Excel.Range</param>
        internal void UpdateTemplateCells(bool p_Clear, Excel.Range p_Range = null)
        {
            // The logged name comes from reflection at run time, so the entry, failure and finish
            // messages all carry the method's own name.
            Context.DebugLog.WriteText(string.Format("SRA - {0} entered.", System.Reflection.MethodInfo.GetCurrentMethod().Name), false);
            // Both are declared outside the try so the finally block undoes only what was set up:
            // interfaceState stays null and alreadyUnprotected stays false if an exception occurs
            // before those steps run.
            InterfaceState interfaceState = null;
            bool alreadyUnprotected = false;
            try
            {
                // The settings are read once here; their *Changed flags decide further down which
                // columns are rewritten and which keep the formulas already in the sheet.
                var taskTemplateSettings = Settings.TaskTemplateSettings;
                var taskTemplateWorksheet = Settings.TaskTemplateWS.ws;
                var taskInternalWorksheet = Settings.TaskInternalWS.ws;
                // The order of these fields matters, because templateIndex below counts their
                // position and uses it as the column index into the formula array.
                var templateColumns       = TaskTemplateFields;

                // Puts the selection on the first cell of the template worksheet before any cell
                // is changed.
                XLRange.SetAsSelection(taskTemplateWorksheet.Cells[1], true);
                // These three ranges on the internal worksheet hold simulated duration, rank
                // correlation and Spearman values. They are the targets of the input links added
                // or removed per row, and they are indexed by the same 1-based task number as the
                // template rows.
                var taskDurationRange = Utility.GetRangeByColumnName(taskInternalWorksheet, ColumnNames.RiskDuration, CalculationType.Simulated);
                var rankCorrelationRange = Utility.GetRangeByColumnName(taskInternalWorksheet, ColumnNames.SENSITIVITYRankCorrelation, CalculationType.Simulated);
                var spearmansRange = Utility.GetRangeByColumnName(taskInternalWorksheet, ColumnNames.SENSITIVITYSpearmans, CalculationType.Simulated);
                // The Distribution and truncation columns are read row by row from the template
                // sheet, so a row's stored distribution name and truncation bounds steer the
                // formula built for it.
                var distributionRange = Utility.GetRangeByColumnName(taskTemplateWorksheet, CustomTaskColumnNames.Distribution);
                var truncationMinRange = Utility.GetRangeByColumnName(taskTemplateWorksheet, CustomTaskColumnNames.TruncationMin);
                var truncationMaxRange = Utility.GetRangeByColumnName(taskTemplateWorksheet, CustomTaskColumnNames.TruncationMax);
                // Column letters
                string idLetter       = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(taskTemplateWorksheet, ColumnNames.ID, CalculationType.Deterministic).Column);
                // These letters are joined with row numbers to build A1-style references into the
                // same row. For example, a Param1 letter of "K" on row 12 gives "K12", while the
                // ID letter is prefixed with "$" so its column stays fixed.
                string optimisticLetter  = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(taskTemplateWorksheet, CustomTaskColumnNames.Optimistic).Column);
                string mostLikelyLetter  = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(taskTemplateWorksheet, CustomTaskColumnNames.MostLikely).Column);
                string pessimisticLetter = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(taskTemplateWorksheet, CustomTaskColumnNames.Pessimistic).Column);
                string param1Letter   = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(taskTemplateWorksheet, CustomTaskColumnNames.Param1).Column);
                string param2Letter   = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(taskTemplateWorksheet, CustomTaskColumnNames.Param2).Column);
                string param3Letter   = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(taskTemplateWorksheet, CustomTaskColumnNames.Param3).Column);
                string param4Letter   = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(taskTemplateWorksheet, CustomTaskColumnNames.Param4).Column);
                string param5Letter   = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(taskTemplateWorksheet, CustomTaskColumnNames.Param5).Column);
                string truncationMinLetter = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(taskTemplateWorksheet, CustomTaskColumnNames.TruncationMin).Column);
                string truncationMaxLetter = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(taskTemplateWorksheet, CustomTaskColumnNames.TruncationMax).Column);
                // Reference names
                string referenceName         = Utility.GetReferenceName(ColumnNames.RiskDuration, false);
                // The reference names are built once, outside the loops, and passed to every
                // formula generator for every row.
                string referenceNameTaskUID    = Utility.GetReferenceName(ColumnNames.UniqueID, false);
                string optimisticReferenceName  = Utility.GetReferenceName(ColumnNames.Optimistic, false);
                string riskIndexReferenceName = Utility.GetReferenceName(ColumnNames.RiskIndex, false);
                // Determine if we should force everything to simulate, or only update cells which are not already filled out?
                TaskTemplateDistributionType? forceDistribution = null;
                // Forcing happens only when the distribution type setting changed. In that case
                // every row gets that type, or None when p_Clear is set, instead of the name
                // stored in its own Distribution cell. When the setting is unchanged,
                // forceDistribution stays null and each row keeps its own type.
                if (taskTemplateSettings.DistributionTypeChanged)
                    forceDistribution = (p_Clear ? TaskTemplateDistributionType.None : taskTemplateSettings.DistributionType);
                // Optional Task Template parameter details to be stored in file.
                string distributionComment = null;
                // The parameter description is built once because a forced type is the same for
                // every row. Rows that use their own type get a description later, and only when
                // ShowParamInfoChanged is set.
                if (taskTemplateSettings.ShowParamInfo && forceDistribution.HasValue)
                {
                    distributionComment = Utility.GetParametersDescription(this, forceDistribution.Value, false);
                }

                // The interface state is taken only after all ranges and names are resolved, and
                // it is restored in finally. The status text set here is later replaced by the
                // per-column progress messages.
                interfaceState = XLApplication.SetInterfaceState(Context.ExcelApplication,
                    Utility.LocalizeExcelStatus(Context, "UpdatingModel"),
                    p_ShowTimerCursor: true);

                // Enable writing via code when task template is used for simulation model (part of the report).
                alreadyUnprotected = XLWorksheet.IsProtectedFromChangesViaCode(taskTemplateWorksheet) &&
                    Context.ProtectedSheetManager.UnprotectSheet(taskTemplateWorksheet);

                // Retrieve 2-dimensional array of current task template settings, from model range.
                var taskTemplateModelRange = TemplateRange;
                // The array holds the current formulas of the whole template range. Any entry the
                // loop leaves untouched is written back with the formula it already had, so only
                // cells with a non-null columnValue change.
                var taskTemplateModelFormulas = (Array)XLRange.GetFormulaXObjectLocal(Context, taskTemplateModelRange);
                // Keeps track of the current template index.
                int templateIndex = 0;
                // Calculate top row bounds.
                int firstRow = distributionRange.Rows[1].Row;
                int lastRow = distributionRange.Rows[distributionRange.Rows.Count].Row;

                Context.DebugLog.WriteText(string.Format("SRA - About to edit columns."), false);
                // Loop through columns according to current Task Template settings.
                foreach (var column in templateColumns)
                {
                    // The index is incremented before the needs check, so skipped columns still
                    // advance it and templateIndex keeps matching the column's position in the
                    // template range.
                    templateIndex++;
                    // If column should be updated.
                    if (p_Range != null ||
                        Utility.IsTaskColumnNeededByTemplateSettings(taskTemplateSettings, column))
                    {
                        // Obtain the column's range
                        Excel.Range columnRange = column.GetXLRange(taskTemplateWorksheet);
                        // When a range is given, every template column is considered, but only the
                        // part that overlaps p_Range is updated. Intersect yields null when there
                        // is no overlap, and the check below then skips the column.
                        if (p_Range != null)
                        {
                            columnRange = Context.ExcelApplication.Intersect(columnRange, p_Range);
                        }
                        if (columnRange != null)
                        {
                            int estimatedTotalCellCount = XLRange.GetTotalRowCount(columnRange);
                            // Status is reported about once per hundredth of the column. For
                            // example, 250 rows give an interval of 2, while 60 rows give 0, which
                            // is replaced by 60 so the status shows once, after the last row.
                            int notificationInterval    = estimatedTotalCellCount / 100;
                            if (notificationInterval == 0)
                            {
                                notificationInterval = estimatedTotalCellCount;
                            }

                            // cellIndex counts the rows handled in this column only and starts
                            // again at zero for each column, so the progress shown beside each
                            // header starts at zero.
                            int cellIndex = 0;
                            string columnLetter = Utility.GetExcelColumnName(columnRange.Column);

                            // For each row in this column's range
                            foreach (Excel.Range r in columnRange.Areas)
                            {
                                // A range intersected with p_Range can have several areas, so the
                                // rows of each area are walked in turn.
                                foreach (Excel.Range currentRow in r.Rows)
                                {
                                    int currentRowNumber        = currentRow.Row;
                                    // Example: with the Distribution column starting at row 5,
                                    // sheet row 7 gives task index 2 for Schedule.Tasks and task
                                    // number 3 for the 1-based Cells lookups and the array row.
                                    int currentTaskIndex        = currentRowNumber - firstRow;
                                    int currentTaskNumber       = currentTaskIndex + 1;
                                    var currentTask             = Schedule.Tasks.Item(currentTaskIndex);
                                    bool? lockedStatus          = null;
                                    object columnValue          = null;
                                    bool isSummaryTaskRow       = currentTask.IsSummary;
                                    bool isMileStoneTaskRow     = currentTask.IsMilestone;
                                    bool hasZeroDurationTaskRow = currentTask.HasNoDuration;
                                    // Only milestones and summaries are excluded from regular
                                    // rows; the active flag is checked separately below, so an
                                    // inactive ordinary task still counts as a regular row.
                                    bool isRegularTaskRow       = (!isSummaryTaskRow && !isMileStoneTaskRow);
                                    bool isActiveTaskRow        = currentTask.IsActive;

                                    // obtain the distribution type.
                                    TaskTemplateDistributionType distributionType;
                                    if (forceDistribution.HasValue)
                                    {
                                        distributionType = forceDistribution.Value;
                                    }
                                    else
                                    {
                                        // Without forcing, the type comes from the name text in
                                        // this row's Distribution cell, and an empty cell passes
                                        // null to GetDistributionTypeByName.
                                        Excel.Range distributionCell = distributionRange.Cells[currentTaskNumber];
                                        string distributionFunctionName = distributionCell.Value2?.ToString();
                                        distributionType = Utility.GetDistributionTypeByName(this, distributionFunctionName);
                                    }

                                    // Calculate values specific to columns.
                                    switch (column.ColumnName)
                                    {
                                        case ColumnNames.RiskCriticality:
                                            // Criticality is always locked. Active rows get a mean
                                            // formula over the risk index reference, while
                                            // inactive rows get a plain reference to the simulated
                                            // value.
                                            columnValue = isActiveTaskRow ? Utility.GetFormulaMean(Context, riskIndexReferenceName) : string.Format("=Simulated{0}", column.ReferenceName);
                                            lockedStatus = true;
                                            break;
                                        case ColumnNames.Start:
                                        case ColumnNames.Finish:
                                        case ColumnNames.Active:
                                        case ColumnNames.RiskIndex:
                                        case ColumnNames.SENSITIVITYCruciality:
                                        case ColumnNames.SENSITIVITYIndex:
                                        case ColumnNames.SENSITIVITYCriticality:
                                        case ColumnNames.SENSITIVITYCriticality_Output:
                                            // Output columns change only for active rows whose
                                            // task kind has output turned on, both overall and for
                                            // this column. Clearing puts back the plain simulated
                                            // reference and unlocks the cell; otherwise an output
                                            // formula is built from the header cell in row 1 and
                                            // this row's ID cell.
                                            if (isActiveTaskRow &&
                                                ((isRegularTaskRow  && taskTemplateSettings.OutputSubTasks          && taskTemplateSettings.OutputSubTaskColumns[column.ColumnName]) ||
                                                 (isSummaryTaskRow  && taskTemplateSettings.OutputSummaryTasks      && taskTemplateSettings.OutputSummaryTaskColumns[column.ColumnName]) ||
                                                 (isMileStoneTaskRow && taskTemplateSettings.OutputMilestoneTasks && taskTemplateSettings.OutputMilestoneTaskColumns[column.ColumnName])))
                                            {
                                                if (p_Clear)
                                                {
                                                    columnValue = string.Format("=Simulated{0}", column.ReferenceName);
                                                    lockedStatus = false;
                                                }
                                                else
                                                {
                                                    columnValue = Utility.GetFormulaOutput(Context, column.ReferenceName, columnLetter + "$1", "$" + idLetter + currentRowNumber);
                                                    lockedStatus = true;
                                                }
                                            }
                                            else if (p_Range != null)
                                            {
                                                // When only a range is refreshed, rows that produce
                                                // no output still get the simulated reference,
                                                // locked only for inactive tasks. Without a range,
                                                // such rows get neither a value nor a lock, so the
                                                // cell is left as it was.
                                                columnValue = string.Format("=Simulated{0}", column.ReferenceName);
                                                lockedStatus = !isActiveTaskRow;
                                            }
                                            break;
                                        case ColumnNames.RiskDuration:
                                            // Inactive, milestone and zero-duration rows are
                                            // checked first. An inactive summary task therefore
                                            // never reaches the summary branch and always gets the
                                            // locked simulated reference.
                                            if (!isActiveTaskRow || isMileStoneTaskRow || hasZeroDurationTaskRow)
                                            {
                                                columnValue = string.Format("=Simulated{0}", referenceName);
                                                lockedStatus = true;
                                            }
                                            else if (isSummaryTaskRow &&
                                                     taskTemplateSettings.OutputSummaryTasks &&
                                                     taskTemplateSettings.OutputSummaryTaskColumns[column.ColumnName])
                                            {
                                                // Summary durations follow the same clear-or-output
                                                // pattern as the output columns. Summary rows
                                                // without duration output turned on get nothing
                                                // here, so their cell does not change.
                                                if (p_Clear)
                                                {
                                                    columnValue = string.Format("=Simulated{0}", referenceName);
                                                    lockedStatus = false;
                                                }
                                                else
                                                {
                                                    columnValue = Utility.GetFormulaOutput(Context, referenceName, columnLetter + "$1", "$" + idLetter + currentRowNumber);
                                                    lockedStatus = true;
                                                }
                                            }
                                            else if (isRegularTaskRow)
                                            {   
                                                //if Skip manual distributions is ticked then we should ignore rows which have been set to a manual distribution
                                                if (taskTemplateSettings.SkipManualDistributions)
                                                {
                                                    // The continue below advances the row loop, not the
                                                    // switch, so a Manual row skips the array write,
                                                    // locking, formatting and the progress counter. The
                                                    // name is read again from the cell because
                                                    // distributionType may be a forced type that differs
                                                    // from it.
                                                    Excel.Range dist = distributionRange[currentTaskNumber];
                                                    string distName = dist.Value2?.ToString();

                                                    if (Utility.GetDistributionTypeByName(this, distName) == TaskTemplateDistributionType.Manual)
                                                    {
                                                        continue;
                                                    }
                                                }

                                                Excel.Range _truncationMin = truncationMinRange.Cells[currentTaskNumber]; 
                                                Excel.Range _truncationMax = truncationMaxRange.Cells[currentTaskNumber];
                                                // A truncation bound is referenced only when its
                                                // cell holds a valid value; otherwise an empty
                                                // string is passed and the formula has no bound on
                                                // that side. For example, truncationMinLetter "P" on
                                                // row 12 gives "P12".
                                                bool usesTruncationMin = Utility.IsValidValue(_truncationMin.Value2);
                                                bool usesTruncationMax = Utility.IsValidValue(_truncationMax.Value2);

                                                string truncationMinStr = (usesTruncationMin ? string.Format("{0}{1}", truncationMinLetter, currentRowNumber) : "");
                                                string truncationMaxStr = (usesTruncationMax ? string.Format("{0}{1}", truncationMaxLetter, currentRowNumber) : "");

                                                // The generated formula refers to the header cell in
                                                // row 1, this row's ID cell with a fixed column, the
                                                // five parameter cells of the same row and any
                                                // truncation cells found above.
                                                columnValue = Utility.GetFormulaDistribution(
                                                    Context,
                                                    distributionType,
                                                    referenceName,
                                                    columnLetter + "$1",
                                                    "$" + idLetter + currentRowNumber,
                                                    param1Letter + currentRowNumber,
                                                    param2Letter + currentRowNumber,
                                                    param3Letter + currentRowNumber,
                                                    param4Letter + currentRowNumber,
                                                    param5Letter + currentRowNumber,
                                                    truncationMinStr,
                                                    truncationMaxStr,
                                                    optimisticReferenceName,
                                                    referenceNameTaskUID);
                                                // Only Manual rows stay editable, so the user can
                                                // type a duration into them.
                                                lockedStatus = (distributionType != TaskTemplateDistributionType.Manual);
                                                
                                                // Input links tie this cell to the row's simulated
                                                // duration cell on the internal sheet. None removes
                                                // the link, and every other type adds one.
                                                switch (distributionType)
                                                {
                                                    case TaskTemplateDistributionType.None:
                                                        Utility.RemoveInputLink(Context, taskDurationRange[currentTaskNumber], referenceName);
                                                        break;
                                                    case TaskTemplateDistributionType.Manual:
                                                        Utility.AddInputLink(Context, currentRow, taskDurationRange[currentTaskNumber]);

                                                        // The check reads the cell's current formula, not
                                                        // the array, because the array reaches the sheet
                                                        // only after the loop. A Manual row whose current
                                                        // formula parses as type None gets the plain
                                                        // duration reference instead of the generated
                                                        // formula.
                                                        if (Utility.GetDistributionTypeByFunction(this, currentRow) == TaskTemplateDistributionType.None)
                                                        {
                                                            // If distribution type is None, put back the task duration.
                                                            columnValue = string.Format("={0}", referenceName);
                                                        }
                                                        break;
                                                    default:
                                                        Utility.AddInputLink(Context, currentRow, taskDurationRange[currentTaskNumber]);
                                                        break;
                                                }
                                            }
                                            
                                            break;
                                        case ColumnNames.RiskDistType:
                                            // Rows that cannot carry a distribution (inactive,
                                            // summary, milestone or zero-duration) have every
                                            // custom column blanked and locked, including the
                                            // Distribution name and the parameters.
                                            if (!isActiveTaskRow || !isRegularTaskRow || hasZeroDurationTaskRow)
                                            {
                                                columnValue = "";
                                                lockedStatus = true;
                                            }
                                            else
                                            {
                                                // Skip manuals - we dont want to wipe user data
                                                if (taskTemplateSettings.SkipManualDistributions && distributionType != TaskTemplateDistributionType.Manual)
                                                {
                                                    // This guard matters only when a forced type other
                                                    // than Manual is in effect. Without forcing,
                                                    // distributionType already comes from this cell, so
                                                    // a Manual cell fails the outer test. With forcing,
                                                    // rows whose cell says Manual keep all their custom
                                                    // columns, because continue moves on to the next
                                                    // row.
                                                    Excel.Range dist = distributionRange[currentTaskNumber];
                                                    string distName = dist.Value2?.ToString();

                                                    if (Utility.GetDistributionTypeByName(this, distName) == TaskTemplateDistributionType.Manual)
                                                    {
                                                        continue;
                                                    }
                                                }

                                                // The cast expects every column that reaches this
                                                // case to be a CustomTaskColumn. Any other column
                                                // type throws here, and the catch logs the error and
                                                // rethrows it.
                                                var customColumn = (CustomTaskColumn)column;
                                                var customColumnType = customColumn.CustomTaskColumnName;

                                                var isTaskColumnNeededByDistribution = Utility.IsTaskColumnNeededByDistributionType(customColumnType, distributionType);

                                                // The lock state is set for every custom column of
                                                // an eligible row, even when no value is written, so
                                                // editability always follows the distribution type.
                                                lockedStatus = !Utility.IsTaskColumnEditable(customColumnType, distributionType);

                                                if (isTaskColumnNeededByDistribution)
                                                {
                                                    switch (customColumn.CustomTaskColumnName)
                                                    {
                                                        case CustomTaskColumnNames.Optimistic:
                                                            // The optimistic, most likely and pessimistic
                                                            // values, and Param4 and Param5, are rewritten only
                                                            // when the matching setting changed. Otherwise
                                                            // columnValue stays null and the existing formula in
                                                            // the cell is kept.
                                                            if (taskTemplateSettings.OptimisticValueChanged)
                                                                columnValue = Utility.GetFormulaOptimistic(taskTemplateSettings, currentTask.Duration);
                                                            break;
                                                        case CustomTaskColumnNames.MostLikely:
                                                            if (taskTemplateSettings.MostLikelyValueChanged)
                                                                columnValue = Utility.GetFormulaMostLikely(taskTemplateSettings, currentTask.Duration);
                                                            break;
                                                        case CustomTaskColumnNames.Pessimistic:
                                                            if (taskTemplateSettings.PessimisticValueChanged)
                                                                columnValue = Utility.GetFormulaPessimistic(taskTemplateSettings, currentTask.Duration);
                                                            break;
                                                        case CustomTaskColumnNames.Param1:
                                                            // Param1 to Param3 are always rewritten, as formulas
                                                            // that point to the optimistic, most likely and
                                                            // pessimistic cells in the same row. Param2 is also
                                                            // told whether the type is Lognorm.
                                                            columnValue = Utility.GetFormulaParam1(taskTemplateSettings,
                                                                                                   referenceName, optimisticLetter + currentRowNumber);
                                                            break;
                                                        case CustomTaskColumnNames.Param2:
                                                            columnValue = Utility.GetFormulaParam2(taskTemplateSettings,
                                                                                                   referenceName, mostLikelyLetter + currentRowNumber,
                                                                                                   distributionType == TaskTemplateDistributionType.Lognorm);
                                                            break;
                                                        case CustomTaskColumnNames.Param3:
                                                            columnValue = Utility.GetFormulaParam3(taskTemplateSettings, referenceName, pessimisticLetter + currentRowNumber);
                                                            break;
                                                        case CustomTaskColumnNames.Param4:
                                                            if (taskTemplateSettings.BottomPercentileChanged ||
                                                                taskTemplateSettings.Alpha1Changed ||
                                                                taskTemplateSettings.StandardDeviationChanged)
                                                                columnValue = Utility.GetFormulaParam4(taskTemplateSettings, distributionType, currentTask.Duration);
                                                            break;
                                                        case CustomTaskColumnNames.Param5:
                                                            if (taskTemplateSettings.TopPercentileChanged ||
                                                                taskTemplateSettings.Alpha2Changed)
                                                                columnValue = Utility.GetFormulaParam5(taskTemplateSettings, distributionType);
                                                            break;
                                                        case CustomTaskColumnNames.TruncationMin:
                                                            // The truncation bounds are always reset from the
                                                            // settings and the task's duration type, which
                                                            // replaces any bound typed into those cells.
                                                            columnValue = Utility.GetFormulaTruncationMin(taskTemplateSettings, currentTask.DurationType);
                                                            break;
                                                        case CustomTaskColumnNames.TruncationMax:
                                                            columnValue = Utility.GetFormulaTruncationMax(taskTemplateSettings, currentTask.DurationType);
                                                            break;
                                                        case CustomTaskColumnNames.Distribution:
                                                            // The localized name is written only when the type
                                                            // setting changed, so a forced type then replaces
                                                            // whatever the cell held.
                                                            if (taskTemplateSettings.DistributionTypeChanged)
                                                            {
                                                                columnValue = Utility.LocalizeTaskTemplateDistributionType(this, distributionType);
                                                            }
                                                            // The comment uses the shared description built at
                                                            // the start, which is null when ShowParamInfo is
                                                            // off. When only ShowParamInfo changed, a
                                                            // description is built for this row's own type, or
                                                            // null to drop it.
                                                            if (taskTemplateSettings.DistributionTypeChanged)
                                                            {
                                                                Utility.SetCommentDistribution(this, currentRow, distributionComment);
                                                            }
                                                            else if (taskTemplateSettings.ShowParamInfoChanged)
                                                            {
                                                                var distributionCommentEx = taskTemplateSettings.ShowParamInfo ? Utility.GetParametersDescription(this, distributionType, false) : null;
                                                                Utility.SetCommentDistribution(this, currentRow, distributionCommentEx);
                                                            }
                                                            break;
                                                    }
                                                }
                                                else
                                                {
                                                    // For columns the type does not need, Manual rows
                                                    // are left alone. Other rows have their three-point
                                                    // values refreshed when the settings changed and
                                                    // their parameter cells emptied, while the
                                                    // truncation and Distribution columns get no value
                                                    // here.
                                                    if (distributionType != TaskTemplateDistributionType.Manual)
                                                        switch (customColumn.CustomTaskColumnName)
                                                        {
                                                            case CustomTaskColumnNames.Optimistic:
                                                                if (taskTemplateSettings.OptimisticValueChanged)
                                                                    columnValue = Utility.GetFormulaOptimistic(taskTemplateSettings, currentTask.Duration);
                                                                break;
                                                            case CustomTaskColumnNames.MostLikely:
                                                                if (taskTemplateSettings.MostLikelyValueChanged)
                                                                    columnValue = Utility.GetFormulaMostLikely(taskTemplateSettings, currentTask.Duration);
                                                                break;
                                                            case CustomTaskColumnNames.Pessimistic:
                                                                if (taskTemplateSettings.PessimisticValueChanged)
                                                                    columnValue = Utility.GetFormulaPessimistic(taskTemplateSettings, currentTask.Duration);
                                                                break;
                                                            case CustomTaskColumnNames.Param1:
                                                            case CustomTaskColumnNames.Param2:
                                                            case CustomTaskColumnNames.Param3:
                                                            case CustomTaskColumnNames.Param4:
                                                            case CustomTaskColumnNames.Param5:
                                                                columnValue = "";
                                                                break;
                                                        }
                                                }
                                            }
                                            break;
                                        case ColumnNames.SENSITIVITYRankCorrelation:
                                            // Summary and inactive rows are only locked, and their
                                            // value stays as read. Other rows are reset to 0,
                                            // unlocked and linked to the matching cell on the
                                            // internal worksheet.
                                            if (isSummaryTaskRow || !isActiveTaskRow)
                                            {
                                                lockedStatus = true;
                                            }
                                            else 
                                            { 
                                                //Indicator from 1 to 5.
                                                columnValue = 0;
                                                lockedStatus = false;
                                                Utility.AddInputLink(Context, currentRow, rankCorrelationRange[currentTaskNumber]);
                                            }
                                            break;
                                        case ColumnNames.SENSITIVITYSpearmans:
                                            // The Spearman column follows the same rules as rank
                                            // correlation, but links to its own range on the
                                            // internal worksheet.
                                            if (isSummaryTaskRow || !isActiveTaskRow)
                                            {
                                                lockedStatus = true;
                                            }
                                            else
                                            {
                                                //Actual percentage.
                                                columnValue = 0;
                                                lockedStatus = false;
                                                Utility.AddInputLink(Context, currentRow, spearmansRange[currentTaskNumber]);
                                            }
                                            break;
                                        default:
                                            // Every other column shows schedule data for the task
                                            // and is always locked.
                                            columnValue = Utility.GetSRATaskFieldValue(Schedule, currentTask, column.ColumnName);
                                            lockedStatus = true;
                                            break;
                                    }
                                    // apply calculated values
                                    if (columnValue != null)
                                    {
                                        // The array is indexed with the 1-based task number as the
                                        // row and the column's position as the column, so the
                                        // value lands in the template range cell for this task and
                                        // column.
                                        taskTemplateModelFormulas.SetValue(columnValue, currentTaskNumber, templateIndex);
                                    }
                                    // apply locked status
                                    if (lockedStatus.HasValue)
                                    {
                                        // Locking and formatting reach the sheet at once, unlike
                                        // values, and only when a lock state was chosen. A null
                                        // lockedStatus leaves both lock and format as they were.
                                        currentRow.Locked = lockedStatus;
                                        Utility.SetFormatByCell(this, column, currentTask, currentRow);
                                    }
                                    
                                    cellIndex++;
                                    if (cellIndex % notificationInterval == 0)
                                    {
                                        // The ratio is shown as a whole percentage, so the 125th
                                        // of 250 rows displays about 50%.
                                        var cellCountRatio = (double) cellIndex/(double) estimatedTotalCellCount;
                                        
                                        XLApplication.SetStatusBar(Context.ExcelApplication, Utility.LocalizeExcelStatus(Context, "UpdatingColX",
                                            column.HeaderName, cellCountRatio.ToString("P0"), null, null));
                                    }
                                }
                            }
                        }
                    }
                }

                // A single write updates the whole template range. If an exception is thrown
                // before this line, no template values change, but the locks, formats, comments
                // and input links already applied in the loop remain.
                XLRange.SetFormulaXObjectLocal(Context, taskTemplateModelRange, taskTemplateModelFormulas);
            }
            catch (Exception ex)
            {
                // The failure is logged with the method name and message, then rethrown with a
                // bare throw so the caller sees the original stack trace.
                var errorInfo = string.Format("SRA - {0} failed due to error: {1}",
                    System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message);

                Context.DebugLog.WriteText(errorInfo, false);

                throw;
            }
            finally
            {
                // Re-Enable protection of task template if has been used as summary model
                if (alreadyUnprotected)
                {
                    // Protection is restored only when this call removed it, so a sheet that was
                    // unprotected beforehand stays unprotected.
                    Context.ProtectedSheetManager.RestoreSheetProtection(false);
                }

                // interfaceState is still null when the failure happened before the interface
                // state was taken, so nothing is restored in that case.
                interfaceState?.Restore(Context.ExcelApplication);

                // This runs in finally, so it follows failed calls too, after the loops have
                // created Excel range objects for every row they handled.
                DT.Core.GCUtil.CollectAndRunFinalizers();
                Context.DebugLog.WriteText(string.Format("SRA - {0} finished.", System.Reflection.MethodInfo.GetCurrentMethod().Name), false);
            }
        }
    }   
}
