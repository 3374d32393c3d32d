/*
 * Keeps the template worksheet's risk formulas and the internal task data sheet in step.
 * RemoveReferenceName finds template formulas that use a defined reference name, has
 * ReplaceReferenceNameForValue put the matching data-sheet value in place of each use, and then
 * deletes the name. UpdateInputLinks walks the template fields and, task by task, points
 * data-sheet input cells either at template cells (AddInputLink) or back at the reference name
 * (RemoveInputLink). ValidateOutputCell and ValidateInputCell strip the wrong kind of risk
 * function from a cell's formula, falling back to a "=Simulated" name formula when nothing valid
 * is left. UpdateInputTruncation sets, replaces or clears the RiskTruncate2 property on each
 * distribution function in a cell.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using System.Reflection;

using Excel = Microsoft.Office.Interop.Excel;

using Galvator.DT.Core;
using Galvator.DT.XLUtil;
using Galvator.Risk.Main;
using Galvator.Risk.Schedule;

namespace Galvator.Risk.SRA
{
    internal static partial class Utility
    {
        /// <summary>
        /// Swaps every template formula use of the column's reference name for a literal value from
        /// the data sheet, then deletes the name. When p_IsSimulated is set, the name gets the
        /// "Simulated" prefix and values come from the simulated data column. A blank or undefined
        /// name returns with nothing changed.
        /// </summary>
        internal static void RemoveReferenceName(SRASchedule p_sraSchedule, ColumnNames p_ColName, Boolean p_IsSimulated)
        {
            if (p_sraSchedule == null)
                throw new ArgumentNullException("p_sraSchedule");

            Excel.Worksheet wsTemplate = p_sraSchedule.Settings.TaskTemplateWS.ws;
            Excel.Worksheet wsData = p_sraSchedule.Settings.TaskInternalWS.ws;

            String referenceName = GetReferenceName(p_ColName, false);

            if (p_IsSimulated)
                referenceName = "Simulated" + referenceName;

            // The existence check uses the prefixed name, so a simulated name is looked up and
            // deleted on its own, apart from the plain one.
            if (String.IsNullOrWhiteSpace(referenceName) || !XLWorksheet.DefinedNameExists(wsTemplate, referenceName, false))
                return;

            // Fetched before the try so that the finally block can still reach it.
            Excel.Name name = wsTemplate.Names.Item(referenceName);
            Boolean deleteName = true;
            try
            {
                // Only formula cells are searched. Excel raises an error here when the sheet has
                // no formula cells; deleteName is still true then, so the catch logs it and the
                // name is still deleted.
                Excel.Range foundCells = wsTemplate.Cells.SpecialCells(Microsoft.Office.Interop.Excel.XlCellType.xlCellTypeFormulas);
                // The match is partial and case sensitive, so a longer name that contains this one
                // also gives a hit; the word-boundary pattern in ReplaceReferenceNameForValue
                // leaves such cells unchanged.
                Excel.Range foundCell = foundCells.Find(referenceName, Type.Missing, Microsoft.Office.Interop.Excel.XlFindLookIn.xlFormulas, Microsoft.Office.Interop.Excel.XlLookAt.xlPart, Microsoft.Office.Interop.Excel.XlSearchOrder.xlByRows, Microsoft.Office.Interop.Excel.XlSearchDirection.xlNext, true, Type.Missing, false);
                // No formula uses the name: deleteName is still true, so the finally block removes
                // the unused name.
                if (foundCell == null)
                    return;

                deleteName = false;
                Excel.Range rngData = GetRangeByColumnName(wsData, p_ColName, p_IsSimulated ? Schedule.CalculationType.Simulated : Schedule.CalculationType.Planned);

                String firstAddress = foundCell.Address[Type.Missing, Type.Missing, Excel.XlReferenceStyle.xlA1, Type.Missing, Type.Missing];
                HashSet<String> visitedAddresses = new HashSet<String> { firstAddress };
                // FindNext wraps around to the first match, so the loop stops when the address of
                // a hit already seen comes back. Comparing by address is needed because the Range
                // objects differ on each call.
                do
                {
                    // Template formulas are matched to data rows by sheet row, as the relative
                    // reference names do: the template's first task row (3, under its two header
                    // rows) takes rngData[1] (data sheet row 2, under its one header row), so a
                    // formula on row 7 takes rngData[5].
                    int pos = foundCell.Row - 2;

                    // An empty or non-numeric data cell is written into the formula as "#REF!" by
                    // the callee.
                    ReplaceReferenceNameForValue(p_sraSchedule.Context, foundCell, referenceName, rngData[pos, Type.Missing].Value2);

                    foundCell = foundCells.FindNext(foundCell);
                } while (foundCell != null && visitedAddresses.Add(foundCell.Address[Type.Missing, Type.Missing, Excel.XlReferenceStyle.xlA1, Type.Missing, Type.Missing]));
                // Reached only when every hit was rewritten without an error.
                deleteName = true;
            }
            catch (Exception ex)
            {
                // Errors are logged and swallowed, so the caller goes on with the next column;
                // some cells may already hold literal values, and the others keep the name.
                string msg = String.Format("SRA - {0} failed due to error: {1}", MethodBase.GetCurrentMethod().Name, ex.Message);

                p_sraSchedule.Context.DebugLog.WriteText(msg, false);
            }
            finally
            {
                // The defined name is deleted when no formula used it or every use was replaced.
                // It is kept when the replacement failed part way, so the formulas not yet
                // rewritten do not show a name error.
                if (deleteName)
                    name.Delete();
            }
        }

        /// <summary>
        /// Puts the value in place of whole-word uses of the name in the cell's formula. For
        /// example, with the name "SimulatedCost" and the value 5, "=SimulatedCost*2" becomes
        /// "=5*2", while "=SimulatedCostMax" is not matched because no word boundary falls after
        /// "Cost".
        /// </summary>
        internal static void ReplaceReferenceNameForValue(AddinContext p_Context, Excel.Range p_Cell, String p_ReferenceName, dynamic p_Value)
        {
            if (p_Context == null)
                throw new ArgumentNullException("p_Context");

            if (p_Cell == null)
                throw new ArgumentNullException("p_Cell");

            String formula = XLRange.GetFormulaXLocal(p_Context, p_Cell, false);
            String searchPattern = string.Format("\\b{0}\\b", p_ReferenceName);
            // Only a Double is written as a number; null from an empty cell and any text value
            // become "#REF!".
            String replaceValue = (p_Value is Double) ? String.Format("{0}", p_Value) : "#REF!";

            String newFormula = System.Text.RegularExpressions.Regex.Replace(formula, searchPattern, replaceValue);
            // The formula is written back only when the pattern matched, so cells that held the
            // name only inside a longer name stay as they were.
            if (formula != newFormula)
            {
                XLRange.SetFormulaXLocal(p_Context, p_Cell, newFormula);
            }
        }

        /// <summary>
        /// Makes the destination cell follow the source cell, using a formula of "=" plus the
        /// source address in the form XLRange.DequalifiedAddress gives for the destination's
        /// worksheet.
        /// </summary>
        internal static void AddInputLink(RiskContext p_Context, Excel.Range p_SourceCell, Excel.Range p_DestCell)
        {
            String formula = String.Concat("=", XLRange.DequalifiedAddress(p_SourceCell, p_DestCell.Worksheet));

            XLRange.SetFormulaXLocal(p_Context, p_DestCell, formula);
        }

        /// <summary>
        /// Points the cell back at the defined name itself; a name R gives the formula "=R".
        /// </summary>
        internal static void RemoveInputLink(RiskContext p_Context, Excel.Range p_DestCell, String p_ReferenceName)
        {
            String formula = String.Concat("=", p_ReferenceName);

            XLRange.SetFormulaXLocal(p_Context, p_DestCell, formula);
        }

        /// <summary>
        /// Links each task's cell in the data sheet's input column to the same row of the template
        /// field. Row taskIdx of both ranges stands for the task at zero-based index taskIdx - 1.
        /// Only Duration, Numbering and Cost columns are touched; other template fields are
        /// skipped.
        /// </summary>
        internal static void UpdateInputLinks(SRASchedule p_sraSchedule)
        {
            RiskContext prodContext = p_sraSchedule.Context;
            Excel.Worksheet wsDataTasks = p_sraSchedule.Settings.TaskInternalWS.ws;
            Excel.Worksheet wsTemplate = p_sraSchedule.Settings.TaskTemplateWS.ws;

            foreach (TaskColumn column in p_sraSchedule.TaskTemplateFields)
            {
                Excel.Range rngTemplate = column.GetXLRange(wsTemplate);
                Excel.Range rngDataTasks = GetRangeByColumnName(wsDataTasks, column.ColumnName, CalculationType.Input);

                if (column.ColumnName == ColumnNames.Duration)
                {
                    for (int taskIdx = 1; taskIdx <= p_sraSchedule.Schedule.Tasks.Count; taskIdx++)
                    {
                        ITask task = p_sraSchedule.Schedule.Tasks.Item(taskIdx - 1);

                        Excel.Range rng = rngDataTasks.Cells[taskIdx, 1];

                        // Summary, milestone and no-duration tasks get no link to the template;
                        // their input cell refers to the name instead.
                        if (task.IsSummary || task.IsMilestone || task.HasNoDuration)
                        {
                            RemoveInputLink(prodContext, rng, column.ReferenceName);
                        }
                        else
                        {
                            Excel.Range rngDurationSim = rngTemplate.Cells[taskIdx, 1];

                            string refAddress = XLRange.GetFormulaXLocal(prodContext, rngDurationSim, true);

                            // A template cell whose formula ends in the simulated name holds only
                            // the simulated result rather than an input, so the data cell is
                            // pointed at the name instead of at that cell.
                            if (refAddress.EndsWith("Simulated" + column.ReferenceName))
                                RemoveInputLink(prodContext, rng, column.ReferenceName);
                            else
                                AddInputLink(prodContext, rngDurationSim, rng);
                        }
                    }
                }
                else if (column.ColumnName == ColumnNames.Numbering || column.ColumnName == ColumnNames.Cost)
                {
                    for (int taskIdx = 1; taskIdx <= p_sraSchedule.Schedule.Tasks.Count; taskIdx++)
                    {
                        ITask task = p_sraSchedule.Schedule.Tasks.Item(taskIdx - 1);

                        Excel.Range rng = rngDataTasks.Cells[taskIdx, 1];

                        if (task.IsSummary)
                        {
                            // Summary tasks get a literal 0 in both Numbering and Cost instead of
                            // a link.
                            rng.Value2 = 0;
                        }
                        else
                        {
                            Excel.Range rngNumberingSim = rngTemplate.Cells[taskIdx, 1];

                            AddInputLink(prodContext, rngNumberingSim, rng);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// A cell whose value fails IsValidValue is reset to "=Simulated" plus the name. Otherwise
        /// every distribution function is removed from its formula, since an output cell must not
        /// draw a random input. Returns whether the formula had a risk output function before it
        /// was changed; the reset branch returns false.
        /// </summary>
        internal static Boolean ValidateOutputCell(RiskContext p_Context, Excel.Range p_Cell, String p_ReferenceName)
        {
            if (p_Context == null)
                throw new ArgumentNullException("p_Context");

            if (p_Cell == null)
                throw new ArgumentNullException("p_Cell");

            if (String.IsNullOrWhiteSpace(p_ReferenceName))
                throw new ArgumentNullException("p_ReferenceName");

            Boolean hasRiskOutputFunction = false;

            String referenceFormula = String.Concat("=Simulated", p_ReferenceName);

            if (!IsValidValue(p_Cell.Value2))
            {
                XLRange.SetFormulaXLocal(p_Context, p_Cell, referenceFormula);
            }
            else
            {
                String originalFormula = "";

                String formula = XLRange.GetFormulaXLocal(p_Context, p_Cell, true);

                originalFormula = formula;

                using (var pef = new Galvator.DT.ParseExcelFormula.ParsedExcelFormula(p_Context.NativeContext, true, formula))
                {
                    hasRiskOutputFunction = pef.HasRiskOutputFunction;
                    if (pef.HasDistributionFunction)
                    {
                        foreach (var distFunction in pef.RiskDistributionFunctions)
                        {
                            // Replace removes every copy of the function text, so repeated
                            // identical functions are all removed.
                            formula = formula.Replace(distFunction.Text, "");
                        }
                    }
                }

                if (originalFormula != formula)
                {
                    // Operators left at the end by the removal are trimmed. For example,
                    // "=A1+RiskNormal(5,1)" becomes "=A1+" and then "=A1".
                    formula = formula.TrimEnd(new char[] { '=',  '+', '-', '*', '/', '@' });

                    if (!IsValidValue(formula))
                        formula = referenceFormula;

                    XLRange.SetFormulaXLocal(p_Context, p_Cell, formula);
                }
            }

            return hasRiskOutputFunction;
        }

        /// <summary>
        /// Does the same as ValidateOutputCell with the roles swapped: risk output functions are
        /// removed from an input cell's formula, and the result tells whether it has a distribution
        /// function.
        /// </summary>
        internal static Boolean ValidateInputCell(RiskContext p_Context, Excel.Range p_Cell, String p_ReferenceName)
        {
            if (p_Context == null)
                throw new ArgumentNullException("p_Context");

            if (p_Cell == null)
                throw new ArgumentNullException("p_Cell");

            if (String.IsNullOrWhiteSpace(p_ReferenceName))
                throw new ArgumentNullException("p_ReferenceName");

            Boolean hasRiskDistributionFunction = false;

            String referenceFormula = String.Concat("=Simulated", p_ReferenceName);

            if (!IsValidValue(p_Cell.Value2))
            {
                XLRange.SetFormulaXLocal(p_Context, p_Cell, referenceFormula);
            }
            else
            {
                String originalFormula = "";

                String formula = XLRange.GetFormulaXLocal(p_Context, p_Cell, true);

                originalFormula = formula;

                using (var pef = new Galvator.DT.ParseExcelFormula.ParsedExcelFormula(p_Context.NativeContext, true, formula))
                {
                    hasRiskDistributionFunction = pef.HasDistributionFunction;
                    if (pef.HasRiskOutputFunction)
                    {
                        foreach (var outputToken in pef.FilterTokens(Galvator.DT.ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.RiskOutputFunction))
                        {
                            // The token's text is cut from originalFormula, because its positions
                            // refer to the unchanged text and earlier removals shift the positions
                            // in formula.
                            var searchPattern = originalFormula.Substring(outputToken.Position.Start, outputToken.Length);
                            formula = formula.Replace(searchPattern, "");
                        }
                    }
                }

                if (originalFormula != formula)
                {
                    formula = formula.TrimEnd(new char[] { '=',  '+', '-', '*', '/', '@' });

                    if (!IsValidValue(formula))
                        formula = referenceFormula;

                    XLRange.SetFormulaXLocal(p_Context, p_Cell, formula);
                }
            }

            return hasRiskDistributionFunction;
        }

        /// <summary>
        /// Sets the truncation of every distribution function in the cell to the given bounds. With
        /// list separator "," min "0" and max left blank, the appended text is
        /// ",RiskTruncate2(0,)". If both bounds are blank, an existing truncation is removed and
        /// the other functions keep their text. Returns true only when the formula changed and was
        /// written back.
        /// </summary>
        internal static Boolean UpdateInputTruncation(RiskContext p_Context, Excel.Range p_Cell, String p_TruncationMin = null, String p_TruncationMax = null)
        {
            if (p_Context == null)
                throw new ArgumentNullException("p_Context");

            if (p_Cell == null)
                throw new ArgumentNullException("p_Cell");

            String formula = XLRange.GetFormulaXLocal(p_Context, p_Cell, true);
            String listSeparator = p_Context.ExcelLocalization.ListSeparator;

            String newFormula = formula;

            String newTruncation = "";
            if (!String.IsNullOrWhiteSpace(p_TruncationMin) || !String.IsNullOrWhiteSpace(p_TruncationMax))
            {
                newTruncation = String.Format("{0}RiskTruncate2({1}{0}{2})", listSeparator, String.IsNullOrWhiteSpace(p_TruncationMin) ? "" : p_TruncationMin, String.IsNullOrWhiteSpace(p_TruncationMax) ? "" : p_TruncationMax);
            }

            using (var pef = new Galvator.DT.ParseExcelFormula.ParsedExcelFormula(p_Context.NativeContext, true, formula))
            {
                if (pef.HasDistributionFunction)
                {
                    foreach (var distFunction in pef.RiskDistributionFunctions)
                    {
                        var searchFunction = distFunction.Text;

                        if (distFunction.HasPropertyFunction(Galvator.DT.ParseExcelFormula.ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Truncate))
                        {
                            var searchPropertyFunction = Galvator.DT.XLUtil.ParsedExcelFormulaHelper.GetPropertyFunction(p_Context, distFunction, Galvator.DT.ParseExcelFormula.ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Truncate, -1);
                            // The search runs backward from the property function's start to the
                            // separator before it. The cut then spans that separator through the
                            // end of the token, so the old separator goes with it and
                            // newTruncation brings its own.
                            Int32 prevParaIdx = formula.LastIndexOf(listSeparator, searchPropertyFunction.Token.Position.Start);
                            var replaceString = formula.Substring(prevParaIdx, searchPropertyFunction.Token.Position.Start - prevParaIdx + searchPropertyFunction.Token.Length);

                            // The replacement is made inside the function text first, and then
                            // that text is swapped in the whole formula, so identical copies of
                            // the function elsewhere in the formula change too.
                            var replaceTruncateString = searchFunction.Replace(replaceString, newTruncation);

                            newFormula = newFormula.Replace(searchFunction, replaceTruncateString);
                        }
                        else
                        {
                            // Without an existing truncation, the new property is placed just
                            // before the function's final closing parenthesis.
                            var replaceTruncateString = String.Concat(searchFunction.RemoveTrailingString(")"), newTruncation, ")");

                            newFormula = newFormula.Replace(searchFunction, replaceTruncateString);
                        }
                    }
                }
            }

            if (formula != newFormula)
            {
                XLRange.SetFormulaXLocal(p_Context, p_Cell, newFormula);

                return true; 
            }

            return false;
        }
    }
}
