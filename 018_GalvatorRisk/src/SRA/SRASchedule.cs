/*
 * Gives the SRA schedule its Excel-backed state: the settings, schedule, workbook and main SRA
 * object it works from, plus cell ranges on the task template sheet. The ranges are computed fresh
 * on each read from the template field count and the current task count.
 * EffectiveTaskOutputColumns instead reads the serialization worksheet once and caches the result
 * in a field. A null cache means the list has not been built yet.
 */
using DevExpress.XtraGantt;
using DevExpress.XtraGantt.AddIn;
using DevExpress.XtraGantt.Export;
using DevExpress.XtraGantt.Services;
using Microsoft.Office.Interop.Excel;
using Galvator.DT.Core;
using Galvator.DT.ParseExcelFormula;
using Galvator.DT.Utility;
using Galvator.DT.XLUtil;
using Galvator.Risk.Main;
using Galvator.Risk.Reporting.DatasetReportPlugin;
using Galvator.Risk.Schedule;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using PRI = Galvator.Risk.Reporting;
using Range = Microsoft.Office.Interop.Excel.Range;

namespace Galvator.Risk.SRA
{
    internal partial class SRASchedule
    {
        #region Members


        /// <summary>
        /// Lazy cache behind EffectiveTaskOutputColumns; while null, the next read of that property
        /// rebuilds it from the worksheet.
        /// </summary>
        List<string> m_EffectiveTaskOutputColumns = null;
        List<string> m_EffectiveTaskInputColumns = null;

        List<string> m_EffectiveResourceOutputColumns = null;
        List<string> m_EffectiveResourceInputColumns = null;

        /// <summary>
        /// Main SRA Object from PI
        /// </summary>
        internal SRAMain m_SRAMain = null;

        /// <summary>
        /// Invalid Iteration, Reset flag
        /// </summary>
        internal bool InvalidIteration = false;

        #endregion
        #region Properties



        /// <summary>
        /// Header row of the task template: row 1, columns 1 through TaskTemplateFields.Count();
        /// for example, 5 fields give A1:E1.
        /// </summary>
        internal Range TemplateHeaderRange
        {
            get
            {
                return Settings.TaskTemplateWS.ws.Range[(object)Settings.TaskTemplateWS.ws.Cells[1, 1],
                    (object)Settings.TaskTemplateWS.ws.Cells[1, TaskTemplateFields.Count()]];
            }
        }
        /// <summary>
        /// Task rows start at row 3, so row 2 lies between header and data, and there is one row
        /// per task: 10 tasks give rows 3 to 12. With no tasks the second corner is row 2, and
        /// Excel takes the rectangle between the two corners, so the range covers rows 2 and 3.
        /// </summary>
        internal Range TemplateRange
        {
            get
            {
                return Settings.TaskTemplateWS.ws.Range[(object)Settings.TaskTemplateWS.ws.Cells[3, 1],
                    (object)Settings.TaskTemplateWS.ws.Cells[2 + Schedule.Tasks.Count, TaskTemplateFields.Count()]];
            }
        }

        internal SRASettings Settings { get; set; }
        /// <summary>
        /// Only code inside this class can assign Schedule, though other code can read it.
        /// </summary>
        internal ISchedule Schedule { get; private set; }
        internal SRAImportSettings ImportSettings { get; set; }


        internal Workbook Workbook { get; set; }

        internal string UniqueKey { get; set; }


        /// <summary>
        ///  Gets the Risk PI SRA context
        /// </summary>
        internal Galvator.Risk.Main.RiskContext Context
        {
            // Reads through m_SRAMain, so accessing Context before m_SRAMain is set throws a
            // NullReferenceException.
            get { return m_SRAMain.Context; }
        }

        internal List<string> EffectiveTaskOutputColumns
        {
            get
            {
                // Built only on the first read; later reads return the same list even if the
                // defined-name cells change, unless m_EffectiveTaskOutputColumns is set back to
                // null.
                if (m_EffectiveTaskOutputColumns == null)
                {
                    m_EffectiveTaskOutputColumns = new List<string>();
                    string cell;

                    // The column names come from cells behind defined names on the serialization
                    // worksheet, read from CALC_OUTPUT_FIELD1 through CALC_OUTPUT_FIELD13 in
                    // order.
                    var Worksheet = Utility.GetSRASheetByName(this.Workbook, Constants.SERIALIZATION_WORKSHEET_NAME);

                    //1
                    cell = XLWorksheet.DefinedNameGetRange(Worksheet, Constants.CALC_OUTPUT_FIELD1).Value2;
                    // Empty cells yield a null Value2 and are skipped, so the list holds between 0
                    // and 13 names and later entries move up: if field 2 is empty, field 3's name
                    // sits at index 1.
                    if (cell != null)
                        m_EffectiveTaskOutputColumns.Add(cell);
                    //2
                    cell = XLWorksheet.DefinedNameGetRange(Worksheet, Constants.CALC_OUTPUT_FIELD2).Value2;
                    if (cell != null)
                        m_EffectiveTaskOutputColumns.Add(cell);
                    //3
                    cell = XLWorksheet.DefinedNameGetRange(Worksheet, Constants.CALC_OUTPUT_FIELD3).Value2;
                    if (cell != null)
                        m_EffectiveTaskOutputColumns.Add(cell);
                    //4
                    cell = XLWorksheet.DefinedNameGetRange(Worksheet, Constants.CALC_OUTPUT_FIELD4).Value2;
                    if (cell != null)
                        m_EffectiveTaskOutputColumns.Add(cell);
                    //5
                    cell = XLWorksheet.DefinedNameGetRange(Worksheet, Constants.CALC_OUTPUT_FIELD5).Value2;
                    if (cell != null)
                        m_EffectiveTaskOutputColumns.Add(cell);
                    //6
                    cell = XLWorksheet.DefinedNameGetRange(Worksheet, Constants.CALC_OUTPUT_FIELD6).Value2;
                    if (cell != null)
                        m_EffectiveTaskOutputColumns.Add(cell);
                    //7
                    cell = XLWorksheet.DefinedNameGetRange(Worksheet, Constants.CALC_OUTPUT_FIELD7).Value2;
                    if (cell != null)
                        m_EffectiveTaskOutputColumns.Add(cell);
                    //8
                    cell = XLWorksheet.DefinedNameGetRange(Worksheet, Constants.CALC_OUTPUT_FIELD8).Value2;
                    if (cell != null)
                        m_EffectiveTaskOutputColumns.Add(cell);
                    //9
                    cell = XLWorksheet.DefinedNameGetRange(Worksheet, Constants.CALC_OUTPUT_FIELD9).Value2;
                    if (cell != null)
                        m_EffectiveTaskOutputColumns.Add(cell);
                    //10
                    cell = XLWorksheet.DefinedNameGetRange(Worksheet, Constants.CALC_OUTPUT_FIELD10).Value2;
                    if (cell != null)
                        m_EffectiveTaskOutputColumns.Add(cell);
                    //11
                    cell = XLWorksheet.DefinedNameGetRange(Worksheet, Constants.CALC_OUTPUT_FIELD11).Value2;
                    if (cell != null)
                        m_EffectiveTaskOutputColumns.Add(cell);
                    //12
                    cell = XLWorksheet.DefinedNameGetRange(Worksheet, Constants.CALC_OUTPUT_FIELD12).Value2;
                    if (cell != null)
                        m_EffectiveTaskOutputColumns.Add(cell);
                    //13
                    cell = XLWorksheet.DefinedNameGetRange(Worksheet, Constants.CALC_OUTPUT_FIELD13).Value2;
                    // The thirteenth named cell is the last one read, so at most 13 output columns
                    // are ever collected.
                    if (cell != null)
                        m_EffectiveTaskOutputColumns.Add(cell);
                }

                // Returns the cached list itself rather than a copy, so any caller that adds or
                // removes entries changes what every later read sees.
                return m_EffectiveTaskOutputColumns;
            }
        }

        #endregion
    }
}
