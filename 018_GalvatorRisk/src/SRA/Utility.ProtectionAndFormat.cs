/*
 * Builds the text and formatting that Excel worksheets use to show schedule risk data, and
 * controls worksheet protection and cell locking. GetParametersDescription turns a distribution
 * type into localized lines that pair parameter columns with distribution argument names.
 * SetCommentDistribution writes such text into a cell comment with a bold header, or removes the
 * comment when the text is null. UpdateLockState may unprotect a sheet to change Locked and does
 * not protect it again, so callers reapply ProtectWorksheet afterwards. SetFormatByLockState and
 * SetFormatByColumn then set shading, lock state, width and outline level from the lock state and
 * the column kind.
 */
using System;
using XL = Microsoft.Office.Interop.Excel;
using SExNamespace = Galvator.Risk.Schedule;
using Galvator.Risk.Schedule;
using Microsoft.CSharp.RuntimeBinder;
using Galvator.Risk.Schedule.Import;
using static Galvator.DT.Core.FitLib;
using Galvator.DT.Simulation;
using Galvator.DT.Core;
using XLU;

namespace Galvator.Risk.SRA
{
    internal static partial class Utility
    {
        /// <summary>
        /// Returns one "label: argument name" line per parameter, joined by Environment.NewLine
        /// with no trailing newline. It returns null for None and Manual, which
        /// SetCommentDistribution treats as a request to delete the comment, and it throws for any
        /// other unlisted type.
        /// </summary>
        internal static string GetParametersDescription(SRASchedule p_sraSchedule, TaskTemplateDistributionType p_DistributionType, bool p_SymbolFormat = false)
        {
            if (p_sraSchedule == null)
                throw new ArgumentNullException("p_sraSchedule");

            string paramsDescription;
            Language _language = p_sraSchedule.ImportSettings.Language;
         
            switch (p_DistributionType)
            {
                case TaskTemplateDistributionType.Pert:
                    paramsDescription = LocalizeEnumType(p_sraSchedule, CustomTaskColumnNames.Param1) + ": " + PDFGetArgName(DistributionType.Pert, 0, p_SymbolFormat, _language) + Environment.NewLine +
                                        LocalizeEnumType(p_sraSchedule, CustomTaskColumnNames.Param2) + ": " + PDFGetArgName(DistributionType.Pert, 1, p_SymbolFormat, _language) + Environment.NewLine +
                                        LocalizeEnumType(p_sraSchedule, CustomTaskColumnNames.Param3) + ": " + PDFGetArgName(DistributionType.Pert, 2, p_SymbolFormat, _language);
                    break;
                case TaskTemplateDistributionType.Triang:
                    paramsDescription = LocalizeEnumType(p_sraSchedule, CustomTaskColumnNames.Param1) + ": " + PDFGetArgName(DistributionType.Triang, 0, p_SymbolFormat, _language) + Environment.NewLine +
                                        LocalizeEnumType(p_sraSchedule, CustomTaskColumnNames.Param2) + ": " + PDFGetArgName(DistributionType.Triang, 1, p_SymbolFormat, _language) + Environment.NewLine +
                                        LocalizeEnumType(p_sraSchedule, CustomTaskColumnNames.Param3) + ": " + PDFGetArgName(DistributionType.Triang, 2, p_SymbolFormat, _language);
                    break;
                case TaskTemplateDistributionType.Uniform:
                    // Uniform lists only Param1 and Param3, paired with Uniform argument indices 0
                    // and 1, so Param2 is left out and the result has two lines.
                    paramsDescription = LocalizeEnumType(p_sraSchedule, CustomTaskColumnNames.Param1) + ": " + PDFGetArgName(DistributionType.Uniform, 0, p_SymbolFormat, _language) + Environment.NewLine +
                                        LocalizeEnumType(p_sraSchedule, CustomTaskColumnNames.Param3) + ": " + PDFGetArgName(DistributionType.Uniform, 1, p_SymbolFormat, _language);
                    break;
                // UniformAlt and NormalAlt use the Trigen argument names but skip Param2 and
                // argument index 1, so they produce four lines instead of five.
                case TaskTemplateDistributionType.UniformAlt:
                case TaskTemplateDistributionType.NormalAlt:
                    paramsDescription = LocalizeEnumType(p_sraSchedule, CustomTaskColumnNames.Param1) + ": " + PDFGetArgName(DistributionType.Trigen, 0, p_SymbolFormat, _language) + Environment.NewLine +
                                        LocalizeEnumType(p_sraSchedule, CustomTaskColumnNames.Param3) + ": " + PDFGetArgName(DistributionType.Trigen, 2, p_SymbolFormat, _language) + Environment.NewLine +
                                        LocalizeEnumType(p_sraSchedule, CustomTaskColumnNames.Param4) + ": " + PDFGetArgName(DistributionType.Trigen, 3, p_SymbolFormat, _language) + Environment.NewLine +
                                        LocalizeEnumType(p_sraSchedule, CustomTaskColumnNames.Param5) + ": " + PDFGetArgName(DistributionType.Trigen, 4, p_SymbolFormat, _language);
                    break;
                // These types take all five parameter columns, matched in order to Trigen argument
                // indices 0 to 4.
                case TaskTemplateDistributionType.PertAlt:
                case TaskTemplateDistributionType.TriangAlt:
                case TaskTemplateDistributionType.LognormAlt:
                case TaskTemplateDistributionType.Trigen:
                    paramsDescription = LocalizeEnumType(p_sraSchedule, CustomTaskColumnNames.Param1) + ": " + PDFGetArgName(DistributionType.Trigen, 0, p_SymbolFormat, _language) + Environment.NewLine +
                                        LocalizeEnumType(p_sraSchedule, CustomTaskColumnNames.Param2) + ": " + PDFGetArgName(DistributionType.Trigen, 1, p_SymbolFormat, _language) + Environment.NewLine +
                                        LocalizeEnumType(p_sraSchedule, CustomTaskColumnNames.Param3) + ": " + PDFGetArgName(DistributionType.Trigen, 2, p_SymbolFormat, _language) + Environment.NewLine +
                                        LocalizeEnumType(p_sraSchedule, CustomTaskColumnNames.Param4) + ": " + PDFGetArgName(DistributionType.Trigen, 3, p_SymbolFormat, _language) + Environment.NewLine +
                                        LocalizeEnumType(p_sraSchedule, CustomTaskColumnNames.Param5) + ": " + PDFGetArgName(DistributionType.Trigen, 4, p_SymbolFormat, _language);
                    break;
                // Normal, and Lognorm below, use only Param2 and Param4, matched to argument
                // indices 0 and 1.
                case TaskTemplateDistributionType.Normal:
                    paramsDescription = LocalizeEnumType(p_sraSchedule, CustomTaskColumnNames.Param2) + ": " + PDFGetArgName(DistributionType.Normal, 0, p_SymbolFormat, _language) + Environment.NewLine +
                                        LocalizeEnumType(p_sraSchedule, CustomTaskColumnNames.Param4) + ": " + PDFGetArgName(DistributionType.Normal, 1, p_SymbolFormat, _language);
                    break;
                case TaskTemplateDistributionType.Lognorm:
                    paramsDescription = LocalizeEnumType(p_sraSchedule, CustomTaskColumnNames.Param2) + ": " + PDFGetArgName(DistributionType.Lognorm, 0, p_SymbolFormat, _language) + Environment.NewLine +
                                        LocalizeEnumType(p_sraSchedule, CustomTaskColumnNames.Param4) + ": " + PDFGetArgName(DistributionType.Lognorm, 1, p_SymbolFormat, _language) ;
                    break;
                // Column order and argument order differ here: Param1 shows argument 2, Param3
                // argument 3, Param4 argument 0 and Param5 argument 1.
                case TaskTemplateDistributionType.BetaGeneral:
                    paramsDescription = LocalizeEnumType(p_sraSchedule, CustomTaskColumnNames.Param1) + ": " + PDFGetArgName(DistributionType.BetaGeneral, 2, p_SymbolFormat, _language) + Environment.NewLine +
                                        LocalizeEnumType(p_sraSchedule, CustomTaskColumnNames.Param3) + ": " + PDFGetArgName(DistributionType.BetaGeneral, 3, p_SymbolFormat, _language) + Environment.NewLine +
                                        LocalizeEnumType(p_sraSchedule, CustomTaskColumnNames.Param4) + ": " + PDFGetArgName(DistributionType.BetaGeneral, 0, p_SymbolFormat, _language) + Environment.NewLine +
                                        LocalizeEnumType(p_sraSchedule, CustomTaskColumnNames.Param5) + ": " + PDFGetArgName(DistributionType.BetaGeneral, 1, p_SymbolFormat, _language);
                    break;
                case TaskTemplateDistributionType.None:
                case TaskTemplateDistributionType.Manual:
                    paramsDescription = null;
                    break;
                default:
                    throw new ArgumentOutOfRangeException("p_DistributionType");
            }

            return paramsDescription;
        }

        /// <summary>
        /// Writes the parameter description into the cell's comment, reusing any existing comment,
        /// or removes the comment when the body is null.
        /// </summary>
        internal static void SetCommentDistribution(SRASchedule p_sraSchedule, XL.Range p_Cell, string p_CommentBody)
        {
            if (p_sraSchedule == null)
                throw new ArgumentNullException("p_sraSchedule");
            if (p_Cell == null) 
                throw new ArgumentNullException("p_Cell");


            if (p_CommentBody == null)
            {
                // With no body, any existing comment is deleted; a cell with no comment is left
                // unchanged.
                p_Cell.Comment?.Delete();
                
                return;
            }

            string commentHeader =  LocalizeMiscTex(p_sraSchedule, "ColumnGroup_Parameters");
            string commentFooter = LocalizeMiscTex(p_sraSchedule, "ParamInfoNote_Footer");
            
            // The layout is header line, body lines, a blank line, then the footer.
            string commentText = commentHeader + Environment.NewLine + p_CommentBody + Environment.NewLine + Environment.NewLine + commentFooter;


            // Reusing the existing comment means repeated calls overwrite the text instead of
            // failing on a second AddComment.
            XL.Comment comment = p_Cell.Comment ?? p_Cell.AddComment(Type.Missing);
            comment.Shape.TextFrame.AutoSize = true;
            // Bold is cleared on all characters before the new text is written so that bold left
            // from earlier text does not spread into the body.
            comment.Shape.TextFrame.Characters(Type.Missing, Type.Missing).Font.Bold = false;
            comment.Shape.TextFrame.Characters(Type.Missing, Type.Missing).Text = commentText;
            // Characters starts counting at 1, so a 10-character header makes characters 1 to 10
            // bold and leaves the rest plain.
            comment.Shape.TextFrame.Characters(1, commentHeader.Length).Font.Bold = true;
        }

        internal static void ProtectWorksheet(XL.Worksheet p_WS, string p_Password)
        {
            if (p_WS == null)
                throw new ArgumentNullException("p_WS");

            // Positional arguments follow Worksheet.Protect: drawing objects stay editable,
            // contents, scenarios and UserInterfaceOnly keep Excel's defaults, and formatting of
            // cells, columns and rows stays allowed.
            p_WS.Protect(p_Password, false, Type.Missing, Type.Missing, Type.Missing, true, true, true);
        }


        /// <summary>
        /// Returns true only when Locked actually changed. If the sheet had to be unprotected, it
        /// stays unprotected on return.
        /// </summary>
        internal static bool UpdateLockState(XL.Range p_Range, bool p_IsLocked, string p_Password)
        {
            bool cellLocked = p_Range.Locked;

            // The sheet is unprotected only when Locked is about to change on a protected sheet.
            // Excel raises an error if Locked is changed while the sheet is protected.
            if (cellLocked != p_IsLocked && p_Range.Worksheet.ProtectContents)
                p_Range.Worksheet.Unprotect(p_Password);

            if (cellLocked != p_IsLocked)
            {
                p_Range.Locked = p_IsLocked;
                return true;
            }

            return false;
        }

        internal static void SetFormatByLockState(XL.Range p_Range, bool p_IsFixedColumn = false)
        {

            // TintAndShade runs from -1 (darker) to 1 (lighter): fixed columns get 0, locked cells
            // -0.05 for a slight darkening, and unlocked cells 1.00.
            double i = p_IsFixedColumn ? 0.0 : (p_Range.Locked ? -0.05 : 1.00);

            // DBNull appears when the cells in the range have differing shading. Writing only on a
            // difference avoids needless COM writes.
            if (p_Range.Interior.TintAndShade is DBNull || p_Range.Interior.TintAndShade != i)
                p_Range.Interior.TintAndShade = i;
        }

        /// <summary>
        /// Sets lock state, width and outline level for one task column, and optionally its
        /// distribution combo and cell formats when a schedule is given.
        /// </summary>
        internal static void SetFormatByColumn(XL.Worksheet p_Worksheet, TaskColumn p_TaskCol, XL.Range p_RangeColumn = null, bool p_FormatCells = false, bool p_ResetWidth = false, SRASchedule p_sraSchedule = null)
        {
            if (p_Worksheet == null)
                throw new ArgumentNullException("p_Worksheet");
            if (p_TaskCol == null)
                throw new ArgumentNullException("p_TaskField");

            // An explicitly passed range takes precedence; if neither gives a range, the column is
            // left untouched.
            XL.Range rg = p_RangeColumn ?? p_TaskCol.GetXLRange(p_Worksheet);
            if (rg == null)
                return;

            // Base width 13.57 becomes 6.785 when halved, 54.28 for Duration (×4) and 20.355 for
            // WBSCode (×1.5).
            double width = 13.57;
            // Outline levels start at 1, so group level 0 maps to outline level 1.
            int level = p_TaskCol.GroupLevel + 1;
            // Null means the existing Locked state of the range is kept.
            bool? locked = null;

            // Custom columns never set locked here; only their width changes or their distribution
            // combo is set.
            if (p_TaskCol is CustomTaskColumn customCol)
            {
                switch (customCol.CustomTaskColumnName)
                {
                    case CustomTaskColumnNames.Optimistic:
                    case CustomTaskColumnNames.MostLikely:
                    case CustomTaskColumnNames.Pessimistic:
                        break;
                    case CustomTaskColumnNames.Distribution:
                        // The distribution combo needs the schedule, so it is skipped when none is
                        // passed.
                        if (p_sraSchedule != null)
                            SetComboDistribution(p_sraSchedule, customCol);
                        break;
                    case CustomTaskColumnNames.Param1:
                    case CustomTaskColumnNames.Param2:
                    case CustomTaskColumnNames.Param3:
                    case CustomTaskColumnNames.Param4:
                    case CustomTaskColumnNames.Param5:
                    case CustomTaskColumnNames.TruncationMin:                   
                    case CustomTaskColumnNames.TruncationMax:                  
                        width *= 0.5;
                        break;
                }
            }
            else
            {
                switch (p_TaskCol.ColumnName)
                {
                    case ColumnNames.ID:
                    case ColumnNames.Name:
                    case ColumnNames.FinishDate:
                    case ColumnNames.TruncationMin:
                    case ColumnNames.TruncationMax:
                        locked = true;
                        width *= 0.5;
                        break;
                    case ColumnNames.Duration:
                        locked = true;
                        width *= 4;
                        break;
                    case ColumnNames.Cost:
                        locked = true;
                        break;
                    case ColumnNames.PredecessorList:
                        width *= 0.5;
                        break;
                    case ColumnNames.WBSCode:
                        locked = true;
                        width *= 1.5;
                        break;
                }
            }

            if (locked != null)
                rg.Locked = locked;

            // Width is written only when a reset is asked for, so otherwise widths the user has
            // set are kept.
            if (p_ResetWidth)
                rg.EntireColumn.ColumnWidth = width;

            // OutlineLevel is compared first so it is written only when it differs.
            if (rg.EntireColumn.OutlineLevel != level)
                rg.EntireColumn.OutlineLevel = level;

            // Cell formatting also needs the schedule and is skipped without one even if
            // p_FormatCells is true.
            if (p_FormatCells && p_sraSchedule != null)
                SetFormatByCells(p_sraSchedule, p_TaskCol);
        }
    }
}
