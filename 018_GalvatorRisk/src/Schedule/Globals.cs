/*
 * Holds the sheet names, field identifiers and cell-building helpers used when a schedule is
 * copied into Excel. Utility turns a field position into a column letter and strips a workbook
 * reference down to a bare name. For each task and field, it chooses what goes in the cell: a raw
 * task value, an empty string, or a formula pointing at another sheet. Date columns get a number
 * format built from the workbook's date order and separator. The helpers keep no state and can be
 * called in any order.
 */
using System;
using System.Globalization;
using Microsoft.Office.Interop.Excel;
using System.Windows.Forms;

using Galvator.Risk.Main;
using Galvator.Risk.SRA.Schedule;

namespace Galvator.Risk.Schedule
{
    // Names of interchange sheets in the workbook
    static class Globals
    {
        /// <summary>
        /// SRASchedule's model references spell out "ProjectFieldVal!" and "Schedule!" instead of
        /// using these constants, so renaming a sheet here means changing those strings too.
        /// </summary>
        internal const string TASK_ORIGINAL_DATA_SHEETNAME = "ProjectFieldVal";
        internal const string TASK_MODEL_SHEETNAME = "Model";
        internal const string TASK_SCHEDULE_SHEETNAME = "Schedule";
    }

    /// <summary>
    /// Possible column names of task fields to be imported
    /// These are not what's displayed in the header, but the internal mapping
    /// You should only edit the HeaderName attribute on a TaskColumn to change the column heading name
    /// </summary>
    enum TaskColumnNames
    {
        ID,
        OutlineLevel,
        TaskMode,
        Name,
        Duration,
        StartDate,
        EndDate,
        Predecessors,
        ResourceNames,
        Cost
    }

    /// <summary>
    /// Only scheduleDateFormat produces a format string; InsertTasksIntoWorksheet skips columns
    /// marked None, leaving their format untouched.
    /// </summary>
    enum ColumnFormat
    {
        None,
        scheduleDateFormat
    }

    class Utility
    {
        /// <summary>
        /// Repeated base-26 division where each digit runs 1 to 26 rather than 0 to 25. For 28,
        /// modulo 1 gives B and leaves dividend 1, then modulo 0 gives A, so the result is AB. Zero
        /// or negative input returns an empty string.
        /// </summary>
        internal static string GetExcelColumnName(int columnNumber) // 1-based
        {
            int dividend = columnNumber;
            string columnName = String.Empty;
            while (dividend > 0)
            {
                int modulo = (dividend - 1) % 26;
                columnName = Convert.ToChar(65 + modulo).ToString() + columnName;
                dividend = (dividend - modulo) / 26;
            }
            return columnName;
        }

        /// <summary>
        /// Drops everything from the last ']' on, then the last period and what follows it, then
        /// every '[' and apostrophe. For "'[Book1.xlsx]Sheet1'" the steps give "'[Book1.xlsx", then
        /// "'[Book1", then "Book1". A name like "a.b.xlsx" keeps "a.b" because only the last period
        /// counts.
        /// </summary>
        internal static string CleanseWorkbookName(string p_RawWorkbookName)
        {
            string cleansedWorkbookName;
            int nIndexOfBracket = p_RawWorkbookName.LastIndexOf("]");
            if (nIndexOfBracket >= 0)
            {
                p_RawWorkbookName = p_RawWorkbookName.Substring(0, nIndexOfBracket);
            }
            int nIndexOfPeriod = p_RawWorkbookName.LastIndexOf(".");
            if (nIndexOfPeriod >= 0)
            {
                cleansedWorkbookName = p_RawWorkbookName.Substring(0, nIndexOfPeriod);
            }
            else
            {
                cleansedWorkbookName = p_RawWorkbookName;
            }

            cleansedWorkbookName = cleansedWorkbookName.Replace("[", "");
            cleansedWorkbookName = cleansedWorkbookName.Replace("'", "");
            return cleansedWorkbookName;
        }
        /// <summary>
        /// Date columns get a four-digit year plus 12-hour time. With date order "0" and separator
        /// "/", the result is "m/d/yyyy hh:mm AM/PM". Any other format yields an empty string.
        /// </summary>
        static internal string GetSRATaskFieldFormat(RiskContext p_Context, ColumnAttributes p_sraTaskField)
        {
			if (p_sraTaskField.NumberFormat == ColumnFormat.scheduleDateFormat)
			{
				return getDateFormatString(p_Context, true, "", " hh:mm AM/PM");
			}

			return "";
        }

        /// <summary>
        /// References are built from ReferenceName plus p_row + 1, so reference "Schedule!E" with
        /// p_row 1 gives "=Schedule!E2".
        /// </summary>
        static internal object GetSRATaskFieldValue(ITask p_task, TaskColumn p_sraTaskField, int p_row, SRASettings p_Settings)
        {
			// Switch that calculates the value that should be put in place.  This is typically a value on the
            // task, but it can sometimes be a $ reference.
			switch (p_sraTaskField.TaskColumnName)
			{
				case TaskColumnNames.ID:
					return p_task.ID;
				case TaskColumnNames.OutlineLevel:
					return p_task.OutlineLevel;
				case TaskColumnNames.TaskMode:
					return p_task.TaskMode;
				case TaskColumnNames.Name:
					return p_task.Name;
				case TaskColumnNames.Duration:
					if (!String.IsNullOrEmpty(p_sraTaskField.ReferenceName))  // then it should contain a $ value
					{
						// For p_row 1, a summary task on an output field with DefaultOutputs on
						// gets "=RiskOutput() + Schedule!E2".
						if (p_task.IsSummary && p_sraTaskField.IsOutput)
						{
							if (p_Settings.DefaultOutputs)
							{
								return "=RiskOutput() + " + p_sraTaskField.ReferenceName + (p_row + 1).ToString();
							}
							else
							{
								return p_task.Duration;
							}
						}
						else if (!p_task.IsSummary && p_sraTaskField.IsInput)
						{
							if (p_Settings.DefaultInputs)
							{
								// PERT inputs span plus or minus 10 percent of the duration; for
								// duration 10 this gives RiskPert(9,10,11,...). RiskStatic takes
								// the matching original value cell. ToString uses the invariant
								// culture, so a period is always the decimal separator.
								return @"=RiskPert(" + (p_task.Duration * .9).ToString(CultureInfo.InvariantCulture) + "," + p_task.Duration.ToString(CultureInfo.InvariantCulture) + "," + (p_task.Duration * 1.1).ToString(CultureInfo.InvariantCulture) + ",RiskStatic(" + p_sraTaskField.ReferenceName + (p_row + 1).ToString() + "))";
							}
							else
							{
								return p_task.Duration;
							}
						}
						else
						{
							// Reached for a summary task on an input field, a non-summary task on
							// an output field, or a field marked as neither.
							return "=" + p_sraTaskField.ReferenceName + (p_row + 1).ToString();
						}
					}
					return p_task.Duration;
				case TaskColumnNames.StartDate:
					// SuppressData is checked before ReferenceName, so a suppressed field stays
					// empty even when it has a reference.
					if (p_sraTaskField.SuppressData)
					{
						return "";
					}
					if (!String.IsNullOrEmpty(p_sraTaskField.ReferenceName)) // then it should contain a $ value
					{
						return "=" + p_sraTaskField.ReferenceName + (p_row + 1).ToString();
					}
					return p_task.StartDate;
				case TaskColumnNames.EndDate:
					if (p_sraTaskField.SuppressData)
					{
						return "";
					}
					if (!String.IsNullOrEmpty(p_sraTaskField.ReferenceName)) // then it should contain a $ value
					{
						return "=" + p_sraTaskField.ReferenceName + (p_row + 1).ToString();
					}
					return p_task.EndDate;
				case TaskColumnNames.Cost:
					if (p_sraTaskField.SuppressData)
					{
						return "";
					}
					if (!String.IsNullOrEmpty(p_sraTaskField.ReferenceName)) // then it should contain a $ value
					{
						return "=" + p_sraTaskField.ReferenceName + (p_row + 1).ToString();
					}
					return p_task.Cost;
				case TaskColumnNames.Predecessors:
					return p_task.Predecessors;
				case TaskColumnNames.ResourceNames:
					return p_task.ResourceNames;
				default:
					// Every TaskColumnNames member has a case, so this fires only for a value cast
					// from outside the enum.
					throw new ArgumentOutOfRangeException("TaskField");
			}
		}
        /// <summary>
        /// Orders the parts by Excel's date order code: "0" is month first, "1" day first, "2" year
        /// first. The parts are joined by the localized separator and wrapped in the prefix and
        /// suffix. Order "1" with separator "." and a short year gives "d.m.yy". Any other code
        /// returns an empty string, dropping the prefix and suffix as well.
        /// </summary>
        static internal string getDateFormatString(RiskContext p_Context, bool p_useLongYear, string p_prefix, string p_suffix)
        {
            string dateFormat = "";
            string monthFormat = "m";
            string dayFormat = "d";
            string yearFormat = "yy";
            if (p_useLongYear)
            {
                yearFormat = "yyyy";
            }
            switch (p_Context.ExcelLocalization.DateOrder)
            {
                case "0":
                    dateFormat = String.Format("{0}{2}{1}{3}{1}{4}{5}",
                        p_prefix,
                        p_Context.ExcelLocalization.DateSeparator,
                        monthFormat,
                        dayFormat,
                        yearFormat,
                        p_suffix);
                    break;
                case "1":
                    dateFormat = String.Format("{0}{2}{1}{3}{1}{4}{5}",
                        p_prefix,
                        p_Context.ExcelLocalization.DateSeparator,
                        dayFormat,
                        monthFormat,
                        yearFormat,
                        p_suffix);
                    break;
                case "2":
                    dateFormat = String.Format("{0}{2}{1}{3}{1}{4}{5}",
                        p_prefix,
                        p_Context.ExcelLocalization.DateSeparator,
                        yearFormat,
                        monthFormat,
                        dayFormat,
                        p_suffix);
                    break;
            }
			return dateFormat;
		}
    }
}
