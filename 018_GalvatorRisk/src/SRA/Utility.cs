/*
 * Static helpers for the SRA add-in that share no state and work only from their arguments. They
 * get or create the SRA settings held on the active workbook's risk context, test a worksheet for
 * emptiness, rebuild a stored schedule file into a temporary file, and read schedule-audit
 * switches and lag thresholds. They also turn column numbers into letters, compare value arrays of
 * mixed rank, and shape workbook names, elapsed times and task or project field values for output.
 */
using System;
using Galvator.DT.XLUtil;
using Galvator.Risk.Main;
using DevExpress.XtraGantt;
using DevExpress.XtraEditors;
using Galvator.Dtcoreui.Addin;
using Galvator.DT.Native.ChartInterface;
using Galvator.DT.Simulation;
using System.Windows.Forms;
using Galvator.DT.Core;
using System.IO;
using Galvator.Risk.Schedule;
using ColumnStyle = Galvator.Risk.Schedule.ColumnStyle;


namespace Galvator.Risk.SRA
{
    static partial class Utility
	{
		#region Utility

		/// <summary>
		/// A helper routine to return the given model settings, or create new settings if required
		/// </summary>
		public static SRASettings GetCurrentSRASettings(SRAMain p_SRAMain, bool p_IsNewModel)
		{
			SRASettings currentSettings;

			// For an SRA workbook the settings are rebuilt and stored on every call, with the flag
			// passed to the constructor depending on p_IsNewModel. Any other workbook reuses its
			// stored settings and only creates and stores them the first time.
			var isSRAWorkbook = SRAMain.IsSRAWorkbook(p_SRAMain.Context.ExcelApplication.ActiveWorkbook);
			var activeRiskWorkbook = p_SRAMain.Context[p_SRAMain.Context.ExcelApplication.ActiveWorkbook];

			if (isSRAWorkbook && p_IsNewModel)
			{
				currentSettings = new SRASettings(p_SRAMain, false);
				activeRiskWorkbook.SRASettings = currentSettings;
			}
			else if (isSRAWorkbook && !p_IsNewModel)
			{
				currentSettings = new SRASettings(p_SRAMain, true);
				activeRiskWorkbook.SRASettings = currentSettings;
			}
			else
			{
				if (activeRiskWorkbook.SRASettings != null)
				{
					currentSettings = (SRASettings)activeRiskWorkbook.SRASettings;
				}
				else
				{
					currentSettings = new SRASettings(p_SRAMain, false);
					activeRiskWorkbook.SRASettings = currentSettings;
				}
			}

			return currentSettings;
		}

		public static void QuickScreenUpdate()
		{
		}

		/// <summary>
		/// p_Context must be a RiskContext; any other object fails the cast with
		/// InvalidCastException.
		/// </summary>
		internal static void DebugLogCallback(object p_Context, string p_Text)
		{
			((RiskContext)p_Context).DebugLog.WriteText(p_Text);
		}

		internal static bool IsWorksheetEmpty(RiskContext p_Context, Microsoft.Office.Interop.Excel.Worksheet p_Worksheet)
		{
			try
			{
				var sheetCells = p_Worksheet.Cells;
                // CountA counts non-blank cells across the whole sheet, so a count of zero means
                // nothing is entered anywhere.
                var count = p_Context.ExcelApplication.WorksheetFunction.CountA(sheetCells);
				if (!(count == 0))
				{
					return false;
				}
				return true;
			}
			catch
			{
				// Any failure while counting is reported as a non-empty sheet.
				return false;
			}
		}

		internal static string ReconstituteScheduleFile(Microsoft.Office.Interop.Excel.Workbook p_Workbook, string p_UniqueKey)
		{
			// GetTempFileName creates an empty file on disk and returns its path; the stored blob
			// is written into it, and the file stays on disk for the caller. For key "A1" the blob
			// read is "ro_SRA_A1".
			var tempFile = Path.GetTempFileName();
            var blobName = string.Format("ro_SRA_{0}", p_UniqueKey);
            new ExcelInternalDataStorage().CreateFileFromStorage(
                p_Workbook, tempFile, blobName, false);

			return tempFile;
		}

		public static double RetrieveLagThresholds(object p_ScheduleAuditSettings, AuditIssueType p_AuditIssueType)
		{
			// Only the two lag issue types have thresholds; every other type returns 0. The
			// settings object must be a ScheduleAuditSettings or the cast throws.
			double threshold = 0;
			switch (p_AuditIssueType)
			{
				case AuditIssueType.NegativeLags:
					threshold = ((ScheduleAuditSettings)p_ScheduleAuditSettings).NegativeLagsThreshold;
					break;
				case AuditIssueType.PositiveLags:
					threshold = ((ScheduleAuditSettings)p_ScheduleAuditSettings).PositiveLagsThreshold;
					break;
			}
			return threshold;
		}

		public static bool EvaluateAuditSettings(object p_ScheduleAuditSettings, AuditIssueType p_AuditIssueType)
		{
			// Each issue type is checked against its own enable switch, except the three start
			// constraints, which share one switch, and the three finish constraints, which share
			// another. Any type not listed falls to the default and is reported as disabled.
			bool evaluationResult = true;
			switch (p_AuditIssueType)
			{
				case AuditIssueType.StartToFinish:
					if (!((ScheduleAuditSettings)p_ScheduleAuditSettings).StartToFinishLinksEnabled)
						evaluationResult = false;
					break;
				case AuditIssueType.NegativeLags:
					if (!((ScheduleAuditSettings)p_ScheduleAuditSettings).NegativeLagsEnabled)
						evaluationResult = false;
					break;
				case AuditIssueType.PositiveLags:
					if (!((ScheduleAuditSettings)p_ScheduleAuditSettings).PositiveLagsEnabled)
						evaluationResult = false;
					break;
				case AuditIssueType.NoPredecessor:
					if (!((ScheduleAuditSettings)p_ScheduleAuditSettings).NoPredecessorsEnabled)
						evaluationResult = false;
					break;
				case AuditIssueType.NoSuccessor:
					if (!((ScheduleAuditSettings)p_ScheduleAuditSettings).NoSucessorsEnabled)
						evaluationResult = false;
					break;
				case AuditIssueType.StartNoEarlierThan:
				case AuditIssueType.StartNoLaterThan:
				case AuditIssueType.MustStartOn:
					if (!((ScheduleAuditSettings)p_ScheduleAuditSettings).ConstraintsStartEnabled)
						evaluationResult = false;
					break;
				case AuditIssueType.FinishNoEarlierThan:
				case AuditIssueType.FinishNoLaterThan:
				case AuditIssueType.MustFinishOn:
					if (!((ScheduleAuditSettings)p_ScheduleAuditSettings).ConstraintsFinishEnabled)
						evaluationResult = false;
					break;
				case AuditIssueType.OutOfSequence:
					if (!((ScheduleAuditSettings)p_ScheduleAuditSettings).TaskOutOfSequenceEnabled)
						evaluationResult = false;
					break;
				case AuditIssueType.InProgressNonFlat:
					if (!((ScheduleAuditSettings)p_ScheduleAuditSettings).InProgressNonFlatEnabled)
						evaluationResult = false;
					break;
				case AuditIssueType.ContainsSubProject:
					if (!((ScheduleAuditSettings)p_ScheduleAuditSettings).ContainsSubProjectEnabled)
						evaluationResult = false;
					break;
				case AuditIssueType.ContainsManualTask:
					if (!((ScheduleAuditSettings)p_ScheduleAuditSettings).ContainsManualTaskEnabled)
						evaluationResult = false;
					break;
				default:
					evaluationResult = false;
					break;
			}

			return evaluationResult;
		}

		internal static string GetExcelColumnName(int columnNumber)
		{
			// Column numbers map to letters in base 26 without a zero digit. For 28: modulo = 27 %
			// 26 = 1 gives "B" and dividend becomes (28 - 1) / 26 = 1; then modulo 0 gives "A" and
			// dividend becomes 0, so the result is "AB". Zero or negative input returns an empty
			// string.
			int dividend = columnNumber;
			string columnName = string.Empty;
			while (dividend > 0)
			{
				int modulo = (dividend - 1) % 26;
				columnName = Convert.ToChar((char)(65 + modulo)) + columnName;
				dividend = ((dividend - modulo)/26);
			}

			return columnName;
		}

		internal static bool CheckEquality(Array p_Array1, Array p_Array2, int p_ColumnCount, int p_RowCount)
		{
			// Length counts all elements, so a 1x3 two-dimensional array and a three-element
			// one-dimensional array pass this check.
			if (!(p_Array1.Length == p_Array2.Length))
			{
				return false;
			}
			//We transfer data 2D to 2D but sra.XXXGetData functions for DT8 returns 1D data when we go from 10 to x) 
			for (int rowIndex = 1; rowIndex <= p_RowCount; rowIndex++)
			{
				for (int columnIndex = 1; columnIndex <= p_ColumnCount; columnIndex++)
				{
					// Indices start at 1, so both arrays are expected to have lower bound 1, as
					// Excel range values do. A one-dimensional array is read by column index only,
					// so each row compares the same values again.
					if (p_Array1.Rank == 1 & p_Array2.Rank == 1)
					{
						if (!p_Array1.GetValue(columnIndex).Equals(p_Array2.GetValue(columnIndex)))
						{
							return false;
						}
					}
					else if (p_Array1.Rank == 1 & p_Array2.Rank != 1)
					{
						if (!p_Array1.GetValue(columnIndex).Equals(p_Array2.GetValue(rowIndex, columnIndex)))
						{
							return false;
						}
					}
					else if (p_Array1.Rank != 1 & p_Array2.Rank == 1)
					{
						if (!p_Array1.GetValue(rowIndex, columnIndex).Equals(p_Array2.GetValue(columnIndex)))
						{
							return false;
						}
					}
					else if (!p_Array1.GetValue(rowIndex, columnIndex).Equals(p_Array2.GetValue(rowIndex, columnIndex)))
					{
						return false;
					}
				}
			}

			return true;
		}

		internal static string FormatElapsedTime(TimeSpan ts)
		{
			// Format and display the TimeSpan value.
			string elapsedTime = String.Format("{0:00}:{1:00}:{2:00}.{3:00}",
					ts.Hours, ts.Minutes, ts.Seconds,
					ts.Milliseconds / 10);
			Console.WriteLine("RunTime " + elapsedTime);
		
			return elapsedTime;
		}

		internal static string CleanseWorkbookName(string p_RawWorkbookName)
		{
			var returnName = "";
			// Strips a bracketed reference to a bare name. For "'[Book1.xlsx]Sheet1'", cutting at
			// the last "]" leaves "'[Book1.xlsx", cutting at the last "." leaves "'[Book1", and
			// removing "[" and "'" gives "Book1". A name with an inner dot, such as "My.Plan",
			// loses everything from its last dot.
			var myIdx = p_RawWorkbookName.LastIndexOf("]");
			if (myIdx >= 0)
			{
				p_RawWorkbookName = p_RawWorkbookName.Substring(0, myIdx);
			}
			var myTagPos = p_RawWorkbookName.LastIndexOf(".");
			if (myTagPos >= 0)
			{
				returnName = p_RawWorkbookName.Substring(0, myTagPos);
			}
			else
			{
				returnName = p_RawWorkbookName;
			}
			returnName = returnName.Replace("[", "");
			returnName = returnName.Replace("'", "");
			return returnName;
		}

		internal static string GetSRAFieldFormat(RiskContext p_Context, ColumnAttribute p_sraTaskField)
		{
			// Only schedule-date columns get a number format; every other column gets an empty
			// string.
			if (p_sraTaskField.ColumnNumberFormat == ColumnFormat.ScheduleDateFormat)
			{
				// The SRA global separators are hardcoded in the formula compilation code for this chart,
				// so they must be hardcoded into these format strings too
				return GetDateFormatString(p_Context, true, "/", " hh:mm AM/PM");
			}
			else
			{
				return System.String.Empty;
			}
		}

		internal static string GetSRAFieldStyle(ColumnAttribute p_sraTaskField)
		{
			if (p_sraTaskField.Style == ColumnStyle.Currency)
			{
				return "Currency";
			}
			else
			{
				return System.String.Empty;
			}
		}

		internal static object GetSRATaskFieldValue(ISchedule p_sraSchedule, ITask p_task, ColumnAttribute p_sraTaskField)
		{
			// Suppressed data wins over a reference name. A reference name becomes a formula such
			// as "=TaskCost". Otherwise the value comes from the overload that takes the column
			// name.
			if (p_sraTaskField.SuppressData)
			{
				return "";
			}
			else if (!String.IsNullOrEmpty(p_sraTaskField.ReferenceName))
			{
				return "=" + p_sraTaskField.ReferenceName;
			}
			else
			{
				// Return the value of whatever is in the appropriate cell
				return GetSRATaskFieldValue(p_sraSchedule, p_task, p_sraTaskField.ColumnName);
			}
		}

		internal static object GetSRAProjectFieldValue(ISchedule p_sraSchedule, ColumnNames p_ColumnName)
		{
			// The project row answers only these five columns, and ID is always 0 there. Any other
			// column throws ArgumentOutOfRangeException.
			switch (p_ColumnName)
			{
				case ColumnNames.CurrencySymbol:
					return p_sraSchedule.CurrencySymbol;

				case ColumnNames.DurationFormat:
					return p_sraSchedule.DurationFormat;

				case ColumnNames.ShowProjectSummaryTask:
					return p_sraSchedule.ShowProjectSummaryTask;

				case ColumnNames.ID:
					return 0;

				case ColumnNames.Project:
					return p_sraSchedule.ProjectName;
                default:
                    throw new ArgumentOutOfRangeException("ColumnName");
			}
		}
		#endregion
	}
}
