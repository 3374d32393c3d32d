/*
 * Defines the shared behaviour of the SRA schedule worksheets. The constructor binds to a sheet of
 * the given name, reusing it when present and creating it otherwise, and records which kind of
 * worksheet it is. Generate routes by that kind: it builds the internal sheet itself and leaves
 * the template sheet to the subclass. The internal build writes one named column per entry in the
 * settings' column list, hands the data block to the subclass's InsertDataIntoWorksheet, then
 * rebuilds the statistics sheet. UpdateInternalWorksheet clears both sheets before repeating that
 * build.
 */
using System.Linq;

using Galvator.DT.XLUtil;
using Galvator.Risk.Main;
using Settings = Galvator.Risk.SRA.SRASettings;

using Excel = Microsoft.Office.Interop.Excel;
using Galvator.Risk.Schedule;
using System;

namespace Galvator.Risk.SRA
{
    internal abstract class ISRAWorksheet
    {
        internal Excel.Worksheet ws { get; set; }
        internal ScheduleWorksheetType WSType { get; set; }

        /// <summary>
        /// Called by GenerateInternalWorksheet with the data block starting at row 2, column 1, and
        /// with only the non-ScheduleResults columns, in list order.
        /// </summary>
        internal abstract void InsertDataIntoWorksheet(SRASchedule p_sraSchedule,
            Excel.Range p_Range, string p_StepName, UpdateProgressCountDelegate p_MaxCountDelegate, UpdateProgressCountDelegate p_CurrentCountDelegate,
            UpdateProgressTextDelegate p_TextDelegate, GetProgressCancelledDelegate p_GetCanceledDelegate, ColumnAttribute[] p_TaskColumns);

        internal abstract void GenerateTemplateWorksheet(SRASchedule p_sraSchedule,
            UpdateProgressCountDelegate p_MaxCountDelegate, UpdateProgressCountDelegate p_CurrentCountDelegate,
            UpdateProgressTextDelegate p_TextDelegate, GetProgressCancelledDelegate p_CancelDelegate);

        internal abstract void UpdateTemplateWorksheet(SRASchedule p_NewSchedule,
            UpdateProgressCountDelegate p_MaxCountDelegate, UpdateProgressCountDelegate p_CurrentCountDelegate,
            UpdateProgressTextDelegate p_TextDelegate, GetProgressCancelledDelegate p_CancelDelegate, System.Collections.Generic.IEnumerable<ReimportChangeLog> p_ChangeLog);

        internal abstract bool UpdateTemplateColumns(SRASchedule p_NewSchedule);

        internal abstract ColumnAttribute[] GetOriginalColumns(SRASchedule p_sraSchedule);

        internal abstract ColumnAttribute[] GetInputColumns(SRASchedule p_sraSchedule);

        internal abstract ColumnAttribute[] GetOutputColumns(SRASchedule p_sraSchedule);

        /// <summary>
        /// Its result plus one gives the last row the internal sheet uses, since row 1 holds the
        /// names and data starts at row 2.
        /// </summary>
        internal abstract int GetRecordCount(SRASchedule p_sraSchedule);

        internal ISRAWorksheet(RiskContext p_Context, ScheduleWorksheetType p_WSType, Excel.Workbook p_Workbook,
                               string p_SheetName, Excel.XlSheetVisibility p_Visible = Excel.XlSheetVisibility.xlSheetVisible)
        {

            // A null lookup result selects the creation branch, which is the only place p_Visible
            // is used, so an existing sheet keeps its current visibility.
            Excel.Worksheet tempws = Utility.GetSRASheetByName(p_Workbook, p_SheetName, false);
            if (tempws != null) this.ws = tempws;
            else this.ws = Utility.CreateSRASheetByName(p_Context , p_Workbook, p_SheetName, p_Visible);
            this.WSType = p_WSType;
        }

        internal void Generate(SRASchedule p_sraSchedule ,
            UpdateProgressCountDelegate p_MaxCountDelegate, UpdateProgressCountDelegate p_CurrentCountDelegate,
            UpdateProgressTextDelegate p_TextDelegate, GetProgressCancelledDelegate p_CancelDelegate)
        {
            // Any other worksheet type falls through the switch, and nothing is generated.
            switch (this.WSType)
            {
                case ScheduleWorksheetType.TaskInternal:
                    GenerateInternalWorksheet(p_sraSchedule, p_MaxCountDelegate, p_CurrentCountDelegate, p_TextDelegate, p_CancelDelegate);
                    break;

                case ScheduleWorksheetType.TaskTemplate:
                    GenerateTemplateWorksheet(p_sraSchedule, p_MaxCountDelegate, p_CurrentCountDelegate, p_TextDelegate, p_CancelDelegate);
                    break;
            }
        }

        internal void GenerateInternalWorksheet(SRASchedule p_sraSchedule,
            UpdateProgressCountDelegate p_MaxCountDelegate, UpdateProgressCountDelegate p_CurrentCountDelegate,
            UpdateProgressTextDelegate p_TextDelegate, GetProgressCancelledDelegate p_CancelDelegate)
        {

            // Row 1 carries each column's name and data fills rows 2 to rowCount. For 10 records
            // rowCount is 11, so a column whose letter is C gets its name in C1 and its defined
            // name over C2:C11.
            int rowCount = GetRecordCount(p_sraSchedule) + 1;

            int columnIdx = 1;

            // The column loop below reports its column index as the current count against this
            // row-based maximum; InsertDataIntoWorksheet then receives the same delegates.
            if (p_MaxCountDelegate != null) p_MaxCountDelegate(rowCount);
            if (p_CurrentCountDelegate != null) p_CurrentCountDelegate(1);


            foreach (ColumnAttribute column in p_sraSchedule.Settings.ScheduleColumnList.g_Items)
            {
                string columnName = Utility.GetExcelColumnName(columnIdx);
                Excel.Range refNameRange = this.ws.Range[columnName + 1.ToString()];
                Excel.Range valueRange = this.ws.Range[columnName + 2.ToString(), columnName + rowCount.ToString()];

                refNameRange.Value2 = column.NamedRange;
                // The defined name spans only the data rows, so anything using it never sees the
                // header cell.
                XLWorksheet.DefinedNameSetRange(this.ws, column.NamedRange, valueRange);

                if (column.CalculationType == CalculationType.Input)
                {
                    Excel.Range originalColumn = Utility.GetRangeByColumnName(this.ws, column.ColumnName, CalculationType.XLFormula);
                    // The input columns, whose cells hold formulas, give the row-1 cell of their plain counterpart (the
                    // imported values) a reference name, when that counterpart exists on the sheet.
                    if (originalColumn != null) Utility.SetReferenceName(this.ws, originalColumn.EntireColumn.Rows[1], column.ColumnName, false);
                }
                else if (column.CalculationType == CalculationType.ScheduleResults)
                {
                    // ScheduleResults columns are filled by formula here and are left out of the
                    // data block below, so the subclass never writes values into them.
                    Utility.SetFormulaScheduleResults(valueRange, column.OutputName);
                }

                if (p_CurrentCountDelegate != null) p_CurrentCountDelegate(columnIdx);
                columnIdx++;
            }

            // Insert the data into the worksheet
            var columnslist = p_sraSchedule.Settings.ScheduleColumnList.g_Items.Where(x => x.CalculationType != CalculationType.ScheduleResults).ToArray();
            // The block starts at column 1 and is exactly as wide as the non-ScheduleResults
            // columns. Its columns therefore line up with the named columns only while every
            // ScheduleResults entry comes after all the others in the list.
            Excel.Range outputRange = this.ws.Range[(object)this.ws.Cells[2,1], (object)this.ws.Cells[rowCount, columnslist.Length]];
            InsertDataIntoWorksheet(p_sraSchedule, outputRange, "InsertingInternalModelData", p_MaxCountDelegate, p_CurrentCountDelegate,
                                    p_TextDelegate, p_CancelDelegate, columnslist);

            // Statistics are rebuilt only after the data is in place.
            Utility.GenerateStatisticsWorksheet(p_sraSchedule);
        }

        internal void UpdateInternalWorksheet(SRASchedule p_sraSchedule,
            UpdateProgressCountDelegate p_MaxCountDelegate, UpdateProgressCountDelegate p_CurrentCountDelegate,
            UpdateProgressTextDelegate p_TextDelegate, GetProgressCancelledDelegate p_CancelDelegate)
        {
            // Clearing first matters when the new schedule has fewer records or columns; without
            // it, cells from the previous build would remain below and beside the new ranges. The
            // statistics sheet comes from the settings and must already be bound.
            ws.Cells.Clear();
            p_sraSchedule.Settings.TaskStatisticsWS.Cells.Clear();
            this.GenerateInternalWorksheet(p_sraSchedule, p_MaxCountDelegate, p_CurrentCountDelegate, p_TextDelegate, p_CancelDelegate);
        }
    }
}
