using System;
using System.Windows.Forms;

using DevExpress.Data;
using DevExpress.XtraEditors;
using DevExpress.XtraBars;

using Galvator.Risk.Schedule;
using Galvator.DT.Native8;

using PDTMain = Galvator.DT;

using MSExcel = Microsoft.Office.Interop.Excel;


namespace Galvator.Risk.SRA
{
	/// <summary>
	/// Shared utility methods
	/// </summary>
	internal static partial class Utility
	{

		// ***** General Utilities ****** //

		#region "Row/Range Format Update Methods (ApplyRangeFormatting())"
		/// <summary>
		/// Update formatting for a row/range based on the new row values
		/// </summary>
		/// <param name="p_sraSchedule">SRA Schedule object</param>
		/// <param name="p_Column">Column object</param>
		/// <param name="p_Task">Input task</param>
		/// <param name="p_Range">Excel range object</param>
		internal static void SetFormatByCell(SRASchedule p_sraSchedule, TaskColumn p_Column, ITask p_Task, MSExcel.Range p_Range)
		{
			//Formatting is driven by the current theme
			long lngThemeDataBGColor = DT.Reporting.ExcelReportThemes.get_ThemeColor(Galvator.DT.Reporting.ThemeItem.DataBackground, false);

			// Background color
			if (p_Range.Interior.ThemeColor != lngThemeDataBGColor) p_Range.Interior.ThemeColor = lngThemeDataBGColor;

			// Summary tasks are shown in Bold
			bool bSummary = p_Task.IsSummary;
			// Each property is written only when it differs. This avoids needless Interop writes,
			// since every assignment is a COM call on the cell.
			if (p_Range.Font.Bold != bSummary) p_Range.Font.Bold = bSummary;

			// Inactive tasks are shown as strikethrough
			bool bInactive = !(p_Task.IsActive);
			if (p_Range.Font.Strikethrough != bInactive) p_Range.Font.Strikethrough = bInactive;

			// The "Name" column is indented according to task's outline level
			if (p_Column.ColumnName == ColumnNames.Name)
			{
				// Outline level is used directly as the Excel indent level, so level 3 gives three
				// indent steps.
				int iOutlineLevel = p_Task.OutlineLevel;
				if (p_Range.IndentLevel != iOutlineLevel) p_Range.IndentLevel = iOutlineLevel;
			}

			// The lock state is applied on every call, before the number-format check, so an early
			// return still leaves the cell locked or unlocked correctly.
			SetFormatByLockState(p_Range, IsAlwaysFixedColumn(p_Column.ColumnName));

			// Unless an import is in progress, keep the cell's established (non-General) number format
			if (p_sraSchedule.Settings.m_SRAMain.OperationState != OperationState.ImportInProgress)
			{
				// Excel reports NumberFormat as DBNull when the cells in a multi-cell range have
				// mixed formats. That case, like "General", counts as no established format, so it
				// falls through and the default is applied.
				if (!(p_Range.NumberFormat is System.DBNull) && p_Range.NumberFormat != "General")
					return;
			}

			// Default to the appropriate number format
			string sNumberFormat = GetDefaultNumberFormat(p_sraSchedule, p_Column, p_Task);

			// During an import, any existing format is replaced with the column and task default.
			if (p_Range.NumberFormat != sNumberFormat) p_Range.NumberFormat = sNumberFormat;
		}
		#endregion
		

	}
}
