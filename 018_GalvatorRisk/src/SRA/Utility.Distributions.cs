/*
 * Builds and reads back the Excel formulas and validation lists behind the schedule's duration
 * distribution columns. GetFormulaDistribution, GetFormulaMean and GetFormulaOutput assemble cell
 * formulas from reference names, using the workbook's localized list separator and an '=@' prefix
 * when the host supports dynamic arrays. SetComboDistribution first rebuilds the defined-name list
 * through PrepareDurationDistributions and then attaches it as an in-cell drop-down to eligible
 * task cells. The IsTaskColumn predicates decide which parameter columns a distribution type uses,
 * must refresh after a settings change, or lets the user edit. GetDistributionTypeByFunction and
 * GetDistributionTypeByName turn cell formulas and names back into distribution types, and
 * CompareDistributionFunctions tests two formulas for the same distribution call.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Office.Interop.Excel;
using Galvator.DT.Core;
using Galvator.DT.ParseExcelFormula;
using Galvator.DT.XLUtil;
using Galvator.Risk.Main;
using Galvator.Risk.Schedule;


namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Utility classes and methods for named references and formulas
    /// </summary>
    internal static partial class Utility
    {
        /// <summary>
        /// Gets a distribution decoration content formula locked for a specific distribution type
        /// </summary>
        /// <param name="p_Context">The application context</param>
        /// <param name="p_DistributionType">The distribution type</param>
        /// <param name="p_Duration">The simulated duration reference name</param>
        /// <param name="p_ColumnName">The output column name</param>
        /// <param name="p_TaskName">The task name</param>
        /// <param name="p_Param1">The first distribution parameter reference</param>
        /// <param name="p_Param2">The second distribution parameter reference</param>
        /// <param name="p_Param3">The third distribution parameter reference</param>
        /// <param name="p_Param4">The fourth distribution parameter reference</param>
        /// <param name="p_Param5">The fifth distribution parameter reference</param>
        /// <param name="p_TruncMin">The truncation minumum reference</param>
        /// <param name="p_TruncMax">The truncation maximum reference</param>
        /// <param name="p_ActualDuration">The actual duration reference name</param>
        /// <param name="p_PercentComplete">The percent complete reference name</param>
        /// <returns>Decoration content formula</returns>
        internal static string GetFormulaDistribution(RiskContext p_Context, TaskTemplateDistributionType p_DistributionType, string p_Duration, string p_ColumnName, string p_TaskName,
                string p_Param1, string p_Param2, string p_Param3, string p_Param4, string p_Param5, string p_TruncMin, string p_TruncMax, string p_ActualDuration, string p_PercentComplete)
        {
            // The switch builds an unterminated call such as "RiskPert(P1,P2,P3". Optional
            // truncation and the property functions are appended after it, and the last ')' of the
            // trailing format closes this outer call. Every argument is inserted as formula text,
            // so the parameters are reference names or expressions, not evaluated values.
            if (p_Context == null)
            {
                throw new ArgumentNullException("p_Context");
            }

            // Separators come from the workbook's localization so that the assembled text uses the
            // regional list separator, for example ';' instead of ','.
            string separator = p_Context.ExcelLocalization.ListSeparator;
            string formula;
            bool hasTrunc;

            switch (p_DistributionType)
            {
                case TaskTemplateDistributionType.Pert:
                    // With separator "," and parameters A, B and C, this gives "RiskPert(A,B,C".
                    // The parenthesis stays open for the suffix appended below.
                    formula = string.Format("RiskPert({1}{0}{2}{0}{3}", separator, p_Param1, p_Param2, p_Param3);
                    hasTrunc = false;
                    break;

                case TaskTemplateDistributionType.Triang:
                    formula = string.Format("RiskTriang({1}{0}{2}{0}{3}", separator, p_Param1, p_Param2, p_Param3);
                    hasTrunc = false;
                    break;

                case TaskTemplateDistributionType.Uniform:
                    // Only Param1 and Param3 are passed and Param2 is skipped. This matches
                    // IsTaskColumnNeededByDistributionType, which requires only Param1 and Param3
                    // among the numbered parameters for Uniform.
                    formula = string.Format("RiskUniform({1}{0}{2}", separator, p_Param1, p_Param3);
                    hasTrunc = false;
                    break;

                case TaskTemplateDistributionType.UniformAlt:
                    // The argument order is Param4, Param1, Param5, Param3, and the same order is
                    // used for NormalAlt. Swapping positions changes which value the function
                    // reads in each slot.
                    formula = string.Format("RiskUniformAlt({1}{0}{2}{0}{3}{0}{4}", separator, p_Param4, p_Param1, p_Param5, p_Param3);
                    hasTrunc = true;
                    break;

                case TaskTemplateDistributionType.NormalAlt:
                    formula = string.Format("RiskNormalAlt({1}{0}{2}{0}{3}{0}{4}", separator, p_Param4, p_Param1, p_Param5, p_Param3);
                    hasTrunc = true;
                    break;

                case TaskTemplateDistributionType.Trigen:
                    // Param4 and Param5 are multiplied by 100 inside the formula text itself. For
                    // example, P4 and P5 become "P4*100" and "P5*100" in
                    // "RiskTrigen(P1,P2,P3,P4*100,P5*100".
                    formula = string.Format("RiskTrigen({1}{0}{2}{0}{3}{0}{4}*100{0}{5}*100", separator, p_Param1, p_Param2, p_Param3, p_Param4, p_Param5);
                    hasTrunc = true;
                    break;

                case TaskTemplateDistributionType.PertAlt:
                    // The quoted text "M. likely" is written as a literal argument between Param1
                    // and Param2. The full order is Param4, Param1, "M. likely", Param2, Param5,
                    // Param3, and TriangAlt uses the same layout.
                    formula = string.Format("RiskPertAlt({1}{0}{2}{0}\"M. likely\"{0}{3}{0}{4}{0}{5}", separator, p_Param4, p_Param1, p_Param2, p_Param5, p_Param3);
                    hasTrunc = true;
                    break;

                case TaskTemplateDistributionType.TriangAlt:
                    formula = string.Format("RiskTriangAlt({1}{0}{2}{0}\"M. likely\"{0}{3}{0}{4}{0}{5}", separator, p_Param4, p_Param1, p_Param2, p_Param5, p_Param3);
                    hasTrunc = true;
                    break;

                case TaskTemplateDistributionType.LognormAlt:
                    // In the slot where PertAlt and TriangAlt put the quoted label, this type
                    // writes the literal 50%. The remaining order is the same as for PertAlt.
                    formula = string.Format("RiskLognormAlt({1}{0}{2}{0}50%{0}{3}{0}{4}{0}{5}", separator, p_Param4, p_Param1, p_Param2, p_Param5, p_Param3);
                    hasTrunc = true;
                    break;

                case TaskTemplateDistributionType.Normal:
                    // Only Param2 and Param4 are used. This agrees with IsTaskColumnEditable,
                    // which makes Param4 but not Param5 editable for Normal and Lognorm.
                    formula = string.Format("RiskNormal({1}{0}{2}", separator, p_Param2, p_Param4);
                    hasTrunc = true;
                    break;

                case TaskTemplateDistributionType.Lognorm:
                    // Besides Param2 and Param4, the duration reference name is passed inside a
                    // RiskShift call as a third argument. The result looks like
                    // "RiskLognorm(P2,P4,RiskShift(Dur)".
                    formula = string.Format("RiskLognorm({1}{0}{2}{0}RiskShift({3})", separator, p_Param2, p_Param4, p_Duration);
                    hasTrunc = true;
                    break;

                case TaskTemplateDistributionType.BetaGeneral:
                    // The order is Param4, Param5, Param1, Param3, and no truncation is allowed
                    // for this type.
                    formula = string.Format("RiskBetaGeneral({1}{0}{2}{0}{3}{0}{4}", separator, p_Param4, p_Param5, p_Param1, p_Param3);
                    hasTrunc = false;
                    break;

                case TaskTemplateDistributionType.None:
                    // No distribution is built here. The cell just refers to the simulated
                    // duration name, so p_Duration "Dur" gives "=SimulatedDur". The dynamic-array
                    // '@' prefix is not applied on this path.
                    return "=Simulated" + p_Duration;

                case TaskTemplateDistributionType.Manual:
                    // Manual distributions get no generated formula, so callers receive null and
                    // must not write it as a formula.
                    return null;

                default:
                    // Any enum value without a case throws. A new distribution type therefore
                    // needs a branch here and in the IsTaskColumn predicates.
                    throw new ArgumentOutOfRangeException("p_DistributionType");
            }

            // Truncation is applied only to types flagged above. Pert, Triang, Uniform and
            // BetaGeneral ignore the truncation bounds even when they are supplied.
            if (hasTrunc)
            {
                // One non-empty bound is enough to add the call, and the other bound is then
                // written as an empty argument. For example, min "T1" with no max gives
                // ",RiskTruncate2(T1,)".
                if (!string.IsNullOrEmpty(p_TruncMin) || !string.IsNullOrEmpty(p_TruncMax))
                {
                    formula += string.Format("{0}RiskTruncate2({1}{0}{2})", separator, p_TruncMin, p_TruncMax);
                }
            }

            // The task and column names are wrapped in an extra pair of parentheses, so they reach
            // RiskName as one grouped argument rather than two. UsePercentComplete is inserted
            // unquoted as the first argument of RiskSraPercentComplete. The final "))" closes
            // RiskSraPercentComplete and then the distribution call left open by the switch.
            formula += string.Format("{0}RiskName(({1}{0}{2})){0}RiskStatic({3}){0}RiskSraPercentComplete({4}{0}{5}{0}{6}))",
                                            separator, p_TaskName, p_ColumnName, p_Duration, "UsePercentComplete", p_ActualDuration, p_PercentComplete);

            // When dynamic arrays are supported, '@' forces implicit intersection so the function
            // keeps its single-cell result instead of being treated as a possible spill.
            return p_Context.ExcelSupportsDynamicArrays ? "=@" + formula : "=" + formula;
        }

        /// <summary>
        /// Gets a mean formula
        /// </summary>
        /// <param name="p_Context">The application context</param>
        /// <param name="p_ReferenceName">The reference name</param>
        /// <returns>The mean formula</returns>
        internal static string GetFormulaMean(RiskContext p_Context, string p_ReferenceName)
        {
            // Builds a mean formula over the simulated value of the given reference. For example,
            // "Dur" gives "=RiskMean(SimulatedDur)", or "=@RiskMean(SimulatedDur)" with dynamic
            // arrays.
            if (p_Context == null)
            {
                throw new ArgumentNullException("p_Context");
            }

            string formula = string.Format("RiskMean({0})", "Simulated" + p_ReferenceName);

            return p_Context.ExcelSupportsDynamicArrays ? "=@" + formula : "=" + formula;
        }

        /// <summary>
        /// Gets an output formula locked for a specific distribution type
        /// </summary>
        /// <param name="p_Context">The application context</param>
        /// <param name="p_ReferenceName">The reference name</param>
        /// <param name="p_ColumnName">The output column name</param>
        /// <param name="p_TaskName">The task name</param>
        /// <returns>The Output formula</returns>
        internal static string GetFormulaOutput(RiskContext p_Context, string p_ReferenceName, string p_ColumnName, string p_TaskName)
        {
            // Builds an output-marking formula that adds the simulated reference to the RiskOutput
            // call. For example, task "T" and column "C" with reference "Dur" give
            // "=RiskOutput((T,C))+SimulatedDur".
            if (p_Context == null)
            {
                throw new ArgumentNullException("p_Context");
            }

            // The task and column pair is grouped in its own parentheses, as in the RiskName call,
            // so the localized separator does not split it into two arguments.
            string separator = p_Context.ExcelLocalization.ListSeparator;

            return p_Context.ExcelSupportsDynamicArrays ? string.Format("=@RiskOutput(({1}{0}{2}))+{3}", separator, p_TaskName, p_ColumnName, "Simulated" + p_ReferenceName)
                                                        : string.Format("=RiskOutput(({1}{0}{2}))+{3}", separator, p_TaskName, p_ColumnName, "Simulated" + p_ReferenceName);
        }

        /// <summary>
        /// Prepares a defined name for the Duration column that contains a list of distributions.
        /// </summary>
        /// <param name="p_sraSchedule">SRASchedule</param>
        internal static void PrepareDurationDistributions(SRASchedule p_sraSchedule)
        {
            // Writes every distribution type's localized name into a row of the serialization
            // sheet, next to a label in A15. It then points the __SRA_DurationDistributions name
            // at those cells, which is the list SetComboDistribution uses for validation.
            if (p_sraSchedule == null)
            {
                throw new ArgumentNullException("p_sraSchedule");
            }

            Worksheet ws = Utility.GetSRASheetByName(p_sraSchedule.Workbook, "ro_SRA_Main", false);

            if (ws == null)
            {
                // Without the serialization sheet there is nowhere to store the list, so the
                // method stops with a user-facing message.
                throw new PalDisplayableException("Serialization worksheet was not found in the active workbook.");
            }

            const string DefinedNameDistributions = "__SRA_DurationDistributions";

            // Enum.GetValues returns every member, including None and Manual, sorted by underlying
            // value. The list length and order therefore follow the enum declaration values.
            Array distributions = Enum.GetValues(typeof(TaskTemplateDistributionType));

            // Create defined name for duration distributions
            Range distributionRange = ws.Range["A15"];

            distributionRange.Value2 = "Duration Distributions";

            // The target range is sized to one row and one column per enum value, starting one
            // column to the right of the label cell.
            Range firstDistribution = XLRange.Resize(XLRange.Offset(distributionRange, 0, 1), 1, distributions.Length);

            // Excel cell indexing is 1-based, so the column counter starts at 1 and ends at
            // distributions.Length.
            int x = 1;

            foreach (TaskTemplateDistributionType distribution in distributions)
            {
                firstDistribution.Cells[1, x].Value2 = LocalizeTaskTemplateDistributionType(p_sraSchedule, distribution);

                ++x;
            }

            // The name is reset on every call, so it always covers the cells just written even if
            // the enum size changed.
            XLWorkbook.DefinedNameSetRange(p_sraSchedule.Workbook, DefinedNameDistributions, firstDistribution, false);
        }

        /// <summary>
        /// Sets validation list for a task field
        /// </summary>
        /// <param name="p_sraSchedule">SRASchedule</param>
        /// <param name="p_TaskField">TaskField</param>
        /// <param name="p_Range">Range</param>
        internal static void SetComboDistribution(SRASchedule p_sraSchedule, TaskColumn p_TaskField, Range p_Range = null)
        {
            // Attaches the distribution drop-down to the task column cells, optionally restricted
            // to p_Range. Only rows whose task carries a real duration receive the list, but
            // validation is cleared on every cell in scope.
            if (p_sraSchedule == null)
            {
                throw new ArgumentNullException("p_sraSchedule");
            }

            if (p_TaskField == null)
            {
                throw new ArgumentNullException("p_TaskField");
            }

            // The full column range is read before any intersection, so its first row anchors the
            // task index mapping below.
            Range rg = p_TaskField.GetXLRange(p_sraSchedule.Settings.TaskTemplateWS.ws);

            // A cell's task index is its row minus this first row. For example, if the column
            // starts at row 10, a cell in row 13 maps to task index 3.
            int iRowFirst = rg.Rows[1].Row;

            if (p_Range != null)
            {
                // Intersect yields null when p_Range does not overlap the column. The method then
                // returns before any validation is touched.
                rg = p_sraSchedule.Context.ExcelApplication.Intersect(rg, p_Range);

                if (rg == null)
                {
                    return;
                }
            }

            Range rgDestination = null;

            foreach (Range cell in rg.Cells)
            {
                int itaskIndex = cell.Row - iRowFirst;

                // Skip tasks without days
                ITask task = p_sraSchedule.Schedule.Tasks.Item(itaskIndex);

                // Inactive, summary, milestone and zero-duration tasks get no distribution list.
                if (!task.IsActive || task.IsSummary || task.IsMilestone || task.HasNoDuration)
                {
                    continue;
                }

                // Eligible cells are merged one by one into a single destination range that starts
                // as null.
                rgDestination = XLRange.Union(rgDestination, cell);
            }

            //Delete any validation on range.
            rg.Validation.Delete();

            // The list cells and their defined name are rebuilt before the validation formula
            // refers to them.
            PrepareDurationDistributions(p_sraSchedule);

            // When no task in scope is eligible, the cells are left with no validation at all.
            if (rgDestination == null)
            {
                return;
            }

            string formula = "=__SRA_DurationDistributions";

            // Create list validation on range.
            var validate = rgDestination.Validation;

            // The list refers to the defined name rather than to fixed cells. The information
            // alert style warns on a value outside the list but lets the user keep it.
            validate.Add(Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, XlDVAlertStyle.xlValidAlertInformation,
                        XlFormatConditionOperator.xlBetween, formula);

            // Setting IgnoreBlank to false means a blank entry is also checked against the list.
            validate.IgnoreBlank = false;

            validate.InCellDropdown = true;

            validate.ShowError = true;
        }

        /// <summary>
        /// Defines a named range for a specific cell location for a specific sheet.
        /// The name of the range is prefixed with __SRA_
        /// </summary>
        /// <param name="p_Worksheet">Worksheet where the location is</param>
        /// <param name="p_StartColumn">Excel column and Row (like RngLocation = (ws, "test", "B2","C3")</param>
        /// <param name="p_EndColumn">Excel column and row</param>
        /// <param name="p_DefinedName">The name for the range</param>
        /// <param name="p_Visible">True if visible. False otherwise</param>
        /// <returns>Range</returns>
        internal static Range CreateAndNameRangeForLocation(Worksheet p_Worksheet, string p_StartColumn, string p_EndColumn, string p_DefinedName, bool p_Visible = true)
        {
            // Both arguments are cell addresses, and the range covers the rectangle they span. For
            // example, "B2" and "C3" give B2:C3.
            Range range = p_Worksheet.Range[p_StartColumn, p_EndColumn];

            // The __SRA_ prefix is added here, so callers pass the bare name.
            XLRange.CreateDefinedName(range, "__SRA_" + p_DefinedName, p_Visible);

            return range;
        }

        /// <summary>
        /// Gets the calculation formula parameter
        /// </summary>
        /// <param name="p_InputFieldName">The input field name</param>
        /// <param name="p_SheetName">The sheet name</param>
        /// <param name="p_DefinedName">The defined name</param>
        /// <param name="p_ListSeparator">The list separator</param>
        /// <returns>The calculation formula parameter</returns>
        internal static string GetCalculationFormulaParameter(string p_InputFieldName, string p_SheetName, string p_DefinedName, string p_ListSeparator)
        {
            // Joins a prefixed field name and a sheet-qualified name with the list separator. For
            // example, ("Dur", "Sheet1", "X", ",") gives "__SRA_Dur,Sheet1!X". The sheet name is
            // inserted as given, with no quoting.
            return "__SRA_" + p_InputFieldName + p_ListSeparator + p_SheetName + "!" + p_DefinedName;
        }

        /// <summary>
        /// Checks whether the specified task column is needed by a specific task distribution type
        /// </summary>
        /// <param name="p_ColumnName">The column name</param>
        /// <param name="p_DistributionType">The task distribution type</param>
        /// <returns>True if the task column is needed by the distribution type. False otherwise.</returns>
        internal static bool IsTaskColumnNeededByDistributionType(CustomTaskColumnNames p_ColumnName, TaskTemplateDistributionType p_DistributionType)
        {
            // The Distribution column itself is needed by every type, including None and Manual.
            if (p_ColumnName == CustomTaskColumnNames.Distribution)
            {
                return true;
            }

            switch (p_DistributionType)
            {
                case TaskTemplateDistributionType.Pert:
                case TaskTemplateDistributionType.Triang:
                    // Pert and Triang need every column except Param4, Param5 and the truncation
                    // bounds. This matches their three-argument formulas, which take no
                    // truncation.
                    return p_ColumnName != CustomTaskColumnNames.Param4 &&
                            p_ColumnName != CustomTaskColumnNames.Param5 &&
                            p_ColumnName != CustomTaskColumnNames.TruncationMin &&
                            p_ColumnName != CustomTaskColumnNames.TruncationMax;

                case TaskTemplateDistributionType.Uniform:
                    // Uniform needs only the two range ends and Param1 and Param3. MostLikely and
                    // Param2 are excluded, consistent with its formula skipping Param2.
                    return p_ColumnName == CustomTaskColumnNames.Pessimistic ||
                            p_ColumnName == CustomTaskColumnNames.Optimistic ||
                            p_ColumnName == CustomTaskColumnNames.Param1 ||
                            p_ColumnName == CustomTaskColumnNames.Param3;

                case TaskTemplateDistributionType.UniformAlt:
                case TaskTemplateDistributionType.NormalAlt:
                    // These formulas use Param4, Param1, Param5, Param3 and truncation, so only
                    // MostLikely and Param2 are left out.
                    return p_ColumnName != CustomTaskColumnNames.MostLikely && p_ColumnName != CustomTaskColumnNames.Param2;

                case TaskTemplateDistributionType.PertAlt:
                case TaskTemplateDistributionType.TriangAlt:
                case TaskTemplateDistributionType.LognormAlt:
                case TaskTemplateDistributionType.Trigen:
                    // These types need every column, including truncation and all five parameters.
                    return true;

                case TaskTemplateDistributionType.Lognorm:
                case TaskTemplateDistributionType.Normal:
                    // Lognorm and Normal read Param2, Param4 and the truncation bounds, together
                    // with the MostLikely column.
                    return p_ColumnName == CustomTaskColumnNames.MostLikely ||
                            p_ColumnName == CustomTaskColumnNames.Param2 ||
                            p_ColumnName == CustomTaskColumnNames.Param4 ||
                            p_ColumnName == CustomTaskColumnNames.TruncationMin ||
                            p_ColumnName == CustomTaskColumnNames.TruncationMax;

                case TaskTemplateDistributionType.BetaGeneral:
                    // BetaGeneral has no truncation, so only the two range ends and Param1,
                    // Param3, Param4 and Param5 are needed.
                    return p_ColumnName == CustomTaskColumnNames.Optimistic ||
                            p_ColumnName == CustomTaskColumnNames.Pessimistic ||
                            p_ColumnName == CustomTaskColumnNames.Param1 ||
                            p_ColumnName == CustomTaskColumnNames.Param3 ||
                            p_ColumnName == CustomTaskColumnNames.Param4 ||
                            p_ColumnName == CustomTaskColumnNames.Param5;

                case TaskTemplateDistributionType.None:
                case TaskTemplateDistributionType.Manual:
                    // No other column is needed here, because the Distribution column was already
                    // handled above.
                    return false;

                default:
                    throw new ArgumentOutOfRangeException("p_DistributionType");
            }
        }

        /// <summary>
        /// Checks whether the specified task column is used by the specified template settings
        /// </summary>
        /// <param name="p_TemplateSettings">Settings for the task template affected by the changes</param>
        /// <param name="p_TaskField">The task column that was changed</param>
        /// <returns>True, if the column is used by the specified template settings</returns>
        internal static bool IsTaskColumnNeededByTemplateSettings(TaskTemplateSettings p_TemplateSettings, TaskColumn p_TaskField)
        {
            // Decides whether a column must be refreshed after the template settings change.
            // Standard columns depend on the output options, and custom columns depend on the
            // change flags.
            switch (p_TaskField.ColumnName)
            {
                case ColumnNames.UniqueID:
                case ColumnNames.Duration:
                case ColumnNames.ActDur:
                case ColumnNames.PercentComplete:
                case ColumnNames.ES:
                case ColumnNames.EF:
                case ColumnNames.LS:
                case ColumnNames.LF:

                    // A standard column is needed when at least one enabled task category (sub,
                    // summary or milestone) has that column switched on in its output map.
                    return (p_TemplateSettings.OutputSubTasks && p_TemplateSettings.OutputSubTaskColumns[p_TaskField.ColumnName]) ||
                            (p_TemplateSettings.OutputSummaryTasks && p_TemplateSettings.OutputSummaryTaskColumns[p_TaskField.ColumnName]) ||
                            (p_TemplateSettings.OutputMilestoneTasks && p_TemplateSettings.OutputMilestoneTaskColumns[p_TaskField.ColumnName]);

                case ColumnNames.Name:

                    // Because && binds tighter than ||, this is true either when summary output
                    // includes Name, or when the distribution type changed to anything other than
                    // None.
                    return p_TemplateSettings.OutputSummaryTasks && p_TemplateSettings.OutputSummaryTaskColumns[p_TaskField.ColumnName]
                            || p_TemplateSettings.DistributionTypeChanged && p_TemplateSettings.DistributionType != TaskTemplateDistributionType.None;

                case ColumnNames.ExternalID:
                    // Custom columns all report ExternalID as their ColumnName, so the field must
                    // be a CustomTaskColumn here, or the cast throws InvalidCastException.
                    var customTaskCol = (CustomTaskColumn)p_TaskField;

                    switch (customTaskCol.CustomTaskColumnName)
                    {
                        case CustomTaskColumnNames.Optimistic:

                            return p_TemplateSettings.DistributionTypeChanged || p_TemplateSettings.OptimisticValueChanged;

                        case CustomTaskColumnNames.MostLikely:

                            return p_TemplateSettings.DistributionTypeChanged || p_TemplateSettings.MostLikelyValueChanged;

                        case CustomTaskColumnNames.Pessimistic:

                            return p_TemplateSettings.DistributionTypeChanged || p_TemplateSettings.PessimisticValueChanged;

                        case CustomTaskColumnNames.Distribution:

                            return p_TemplateSettings.DistributionTypeChanged || p_TemplateSettings.ShowParamInfoChanged;

                        case CustomTaskColumnNames.Param1:
                        case CustomTaskColumnNames.Param2:
                        case CustomTaskColumnNames.Param3:
                        case CustomTaskColumnNames.Param4:
                        case CustomTaskColumnNames.Param5:

                            return p_TemplateSettings.DistributionTypeChanged;

                        case CustomTaskColumnNames.TruncationMin:
                        case CustomTaskColumnNames.TruncationMax:

                            // Truncation columns also refresh while truncation is enabled, even
                            // when the distribution type is unchanged.
                            return p_TemplateSettings.DistributionTypeChanged || p_TemplateSettings.TruncationEnabled;
                    }

                    // Any custom column name not listed above never needs a refresh.
                    return false;

                default:

                    return false;
            }
        }

        /// <summary>
        /// Inidcates whether a task column is editble for the supplied task distribution type
        /// </summary>
        /// <param name="p_ColumnName">The task column name</param>
        /// <param name="p_DistributionType">The task distribution type</param>
        /// <returns>True if the column is editable by the distribution type. False otherwise</returns>
        internal static bool IsTaskColumnEditable(CustomTaskColumnNames p_ColumnName, TaskTemplateDistributionType p_DistributionType)
        {
            switch (p_ColumnName)
            {
                case CustomTaskColumnNames.Optimistic:
                case CustomTaskColumnNames.MostLikely:
                case CustomTaskColumnNames.Pessimistic:

                    // The three-point columns are editable exactly when the chosen distribution
                    // needs them.
                    return IsTaskColumnNeededByDistributionType(p_ColumnName, p_DistributionType);

                case CustomTaskColumnNames.Distribution:

                    return true;

                case CustomTaskColumnNames.TruncationMin:
                case CustomTaskColumnNames.TruncationMax:

                    // The bounds are editable for Manual and for every type whose formula may
                    // append RiskTruncate2, which matches the hasTrunc flags in
                    // GetFormulaDistribution.
                    switch (p_DistributionType)
                    {
                        case TaskTemplateDistributionType.PertAlt:
                        case TaskTemplateDistributionType.TriangAlt:
                        case TaskTemplateDistributionType.Lognorm:
                        case TaskTemplateDistributionType.LognormAlt:
                        case TaskTemplateDistributionType.UniformAlt:
                        case TaskTemplateDistributionType.Normal:
                        case TaskTemplateDistributionType.NormalAlt:
                        case TaskTemplateDistributionType.Trigen:
                        case TaskTemplateDistributionType.Manual:
                            return true;

                        default:

                            return false;
                    }

                case CustomTaskColumnNames.Param1:
                case CustomTaskColumnNames.Param2:
                case CustomTaskColumnNames.Param3:

                    // Param1 to Param3 are editable only for Manual. For all other types, their
                    // content is not user-editable.
                    return p_DistributionType == TaskTemplateDistributionType.Manual;

                case CustomTaskColumnNames.Param4:
                case CustomTaskColumnNames.Param5:

                    switch (p_DistributionType)
                    {
                        case TaskTemplateDistributionType.PertAlt:
                        case TaskTemplateDistributionType.TriangAlt:
                        case TaskTemplateDistributionType.LognormAlt:
                        case TaskTemplateDistributionType.UniformAlt:
                        case TaskTemplateDistributionType.NormalAlt:
                        case TaskTemplateDistributionType.Trigen:
                        case TaskTemplateDistributionType.BetaGeneral:
                        case TaskTemplateDistributionType.Manual:
                            return true;

                        case TaskTemplateDistributionType.Lognorm:
                        case TaskTemplateDistributionType.Normal:

                            // Lognorm and Normal use Param4 but not Param5, so only Param4 is
                            // editable for them.
                            return p_ColumnName == CustomTaskColumnNames.Param4;

                        default:

                            return false;
                    }

                default:

                    // Any other column name throws, so callers must pass only the names handled
                    // above.
                    throw new ArgumentOutOfRangeException("p_ColumnName");
            }
        }

        /// <summary>
        /// Determines whether the specified value is valid.
        /// </summary>
        /// <param name="p_Value">Value to check</param>
        /// <returns>True, if the value is valid</returns>
        internal static bool IsValidValue(object p_Value)
        {
            // Null stays null and gives false. Any other object is judged by its ToString text, so
            // the number 0 becomes "0" and counts as valid.
            return IsValidValue(p_Value != null ? p_Value.ToString() : null);
        }

        /// <summary>
        /// Determines whether the specified value is valid.
        /// </summary>
        /// <param name="p_Value">Value to check</param>
        /// <returns>True, if the value is valid</returns>
        internal static bool IsValidValue(string p_Value)
        {
            // Empty strings and strings made only of white space are treated as missing.
            return !string.IsNullOrWhiteSpace(p_Value);
        }

        /// <summary>
        /// Gets the distribution type based on a distribution type name.
        /// </summary>
        /// <param name="p_sraSchedule">SRASchedule</param>
        /// <param name="p_Name">Distribution name</param>
        /// <returns>TaskTemplateDistributionType</returns>
        internal static TaskTemplateDistributionType GetDistributionTypeByName(SRASchedule p_sraSchedule, string p_Name)
        {
            if (p_sraSchedule == null)
            {
                throw new ArgumentNullException("p_sraSchedule");
            }

            // Check for 'None' type
            if (!IsValidValue(p_Name))
            {
                return TaskTemplateDistributionType.None;
            }

            // Check for non-localized
            TaskTemplateDistributionType val;

            // Matching ignores case, so "pert" gives Pert. IsDefined rejects numeric strings such
            // as "42", which TryParse accepts but which name no member.
            if (Enum.TryParse(p_Name, true, out val) && Enum.IsDefined(typeof(TaskTemplateDistributionType), val))
            {
                return val;
            }

            // Check for the localized 'None'
            if (LocalizeTaskTemplateDistributionType(p_sraSchedule, TaskTemplateDistributionType.None).Equals(p_Name))
            {
                return TaskTemplateDistributionType.None;
            }

            else return TaskTemplateDistributionType.Manual;
        }

        /// <summary>
        ///  Gets the distribution type based on the distribution function
        /// </summary>
        /// <param name="p_sraSchedule">SRASchedule</param>
        /// <param name="p_Cell">Input cell</param>
        /// <returns>TaskTemplateDistributionType</returns>
        internal static TaskTemplateDistributionType GetDistributionTypeByFunction(SRASchedule p_sraSchedule, Range p_Cell)
        {
            if (p_sraSchedule == null)
            {
                throw new ArgumentNullException("p_Context");
            }

            // An empty cell has no distribution.
            if (!IsValidValue(p_Cell.Value2))
            {
                return TaskTemplateDistributionType.None;
            }

            // An unlocked cell is treated as user-entered and reported as Manual without parsing
            // its formula.
            if (!p_Cell.Locked)
            {
                return TaskTemplateDistributionType.Manual;
            }

            RiskContext context = p_sraSchedule.Context;
            // The formula is read in local syntax, so the parser sees the same separators the
            // generated formulas use.
            string formula = XLRange.GetFormulaXLocal(context, p_Cell, true);

            // The parsed formula is disposed on leaving the block, including on the early returns
            // inside it.
            using (ParsedExcelFormula parsedFormula = new ParsedExcelFormula(context.NativeContext, true, formula))
            {
                if (parsedFormula.HasDistributionFunction)
                {
                    // A formula with two or more distribution functions cannot map to one type, so
                    // it counts as Manual.
                    if (parsedFormula.RiskDistributionFunctions.Length > 1)
                    {
                        return TaskTemplateDistributionType.Manual;
                    }

                    // The Risk prefix is stripped before the lookup, so "RiskPert" becomes "Pert"
                    // and resolves to Pert. Unknown names such as a different distribution end up
                    // as Manual.
                    string distributionName = parsedFormula.RiskDistributionFunctions[0].Name.RemoveLeadingString("Risk");

                    return GetDistributionTypeByName(p_sraSchedule, distributionName);
                }
            }

            // A locked, non-empty cell with no distribution function is reported as None.
            return TaskTemplateDistributionType.None;
        }

        /// <summary>
        ///  Gets the distribution type based on the distribution function
        /// </summary>
        /// <param name="p_Context">The Context</param>
        /// <param name="p_FunctionA">Distribution Function</param>
        /// <param name="p_FunctionB">Distribution Function</param>
        /// <returns>boolean</returns>
        internal static bool CompareDistributionFunctions(RiskContext p_Context, string p_FunctionA, string p_FunctionB)
        {
            // Compares two formulas by their single distribution call only, ignoring anything
            // outside that call.
            if (p_Context == null)
            {
                throw new ArgumentNullException("p_Context");
            }

            // A blank formula never matches, even another blank.
            if (!IsValidValue(p_FunctionA) || !IsValidValue(p_FunctionB))
            {
                return false;
            }

            try
            {
                List<string> normalizedFormulas = new List<string>();
                string separator = p_Context.ExcelLocalization.ListSeparator;

                // Each formula is reduced to its function name, then '(', then its non-operator
                // argument texts joined by the separator, then ')'. For example, arguments 1, 2
                // and 3 of RiskPert give "RiskPert(1,2,3)".
                foreach (string distribution in new[] { p_FunctionA, p_FunctionB })
                {
                    using (ParsedExcelFormula parsedFormula = new ParsedExcelFormula(p_Context.NativeContext, true, distribution))
                    {
                        if (parsedFormula.HasDistributionFunction)
                        {
                            if (parsedFormula.RiskDistributionFunctions.Length > 1)
                            {
                                // More than one distribution function makes the comparison fail at
                                // once.
                                return false;
                            }

                            ParsedExcelFormula.RiskDistributionFunction function = parsedFormula.RiskDistributionFunctions[0];
                            string normalizedFormula = function.Name + "(";

                            foreach (var arg in function.Arguments)
                            {
                                if (arg.Token.Types != ParsedExcelFormula.Token.TokenTypes.Operator)
                                {
                                    normalizedFormula += (arg.Text + separator);
                                }
                            }

                            // The loop leaves a separator after the last argument, and it is
                            // removed here before the closing parenthesis is added.
                            normalizedFormula = normalizedFormula.RemoveTrailingString(separator) + ")";

                            normalizedFormulas.Add(normalizedFormula);
                        }
                        else
                        {
                            // A formula without a distribution function fails the comparison, so
                            // two plain formulas are never reported as equal.
                            return false;
                        }
                    }
                }

                // The comparison is ordinal, so argument text that differs only in case or spacing
                // is not equal.
                return normalizedFormulas[0] == normalizedFormulas[1];
            }
            catch (Exception)
            {
                // Any exception during parsing or normalizing is reported as no match rather than
                // being passed on.
                return false;
            }
        }
    }
}
