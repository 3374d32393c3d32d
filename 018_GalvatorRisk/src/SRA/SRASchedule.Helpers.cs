/*
 * Converts OLE Automation date numbers to DateTime, flagging NaN inputs, and pairs task columns
 * with Excel ranges.
 */
using System;
using DevExpress.Data.Filtering;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;
using Microsoft.CSharp.RuntimeBinder;
using Microsoft.Office.Interop.Excel;
using Galvator.Risk.Main;
using Galvator.Risk.Reporting;
using Galvator.Risk.Schedule;
using System.Dynamic;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
namespace Galvator.Risk.SRA
{
    internal partial class SRASchedule
    {
		#region API Methods
		/// <summary>
		/// The flag is only ever set, never cleared, so one flag can collect invalid values across
		/// many calls; for example, 0.0 converts to 30 December 1899 midnight.
		/// </summary>
		private static DateTime OADateToDateTime(double p_Value, ref bool p_InvalidSimulationData)
		{
			if (double.IsNaN(p_Value))
			{
				p_InvalidSimulationData = true;
				return DateTime.MinValue;
			}
			return DateTime.FromOADate(p_Value);
		}
		/// <summary>
		/// Holds a task column together with its Excel worksheet range.
		/// </summary>
		internal struct ColumnAttributeEx
		{
			internal TaskColumn ColAttribute;
			internal Range ColRange;
			internal ColumnAttributeEx(TaskColumn p_ColAttribute, Range p_ColRange)
			{
				this.ColAttribute = p_ColAttribute;
				this.ColRange = p_ColRange;
			}
		}
		#endregion
	}
}
