/*
 * Extension methods over Excel, DevExpress menu and grid objects, each passing its receiver on as
 * the first argument and its other arguments unchanged. Behavior, including what happens with a
 * null receiver, is therefore that of the XLUtil, CoreUI or DXGridUtil helper called. The optional
 * parameters declared here are compiled into each caller, and AddUnboundGridColumn also fixes
 * every flag the grid helper takes.
 */
using DevExpress.Data;
using DevExpress.Utils.Menu;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Grid;
using Galvator.DT.CoreUI;
using Galvator.DT.XLUtil;
using Microsoft.Office.Interop.Excel;
using System;

namespace Galvator.Risk.SRA
{
	/// <summary>
	/// The SRA files call the XLUtil and CoreUI helpers on the Excel, menu and grid objects themselves
	/// (ws.DefinedNameGetRange(name), menu.AddMenuItem(caption, handler)); these forward to the shared helpers.
	/// </summary>
	internal static class HelperExtensions
	{
		internal static Range DefinedNameGetRange(this Worksheet p_Worksheet, string p_Name) => XLWorksheet.DefinedNameGetRange(p_Worksheet, p_Name);
		internal static bool DefinedNameExists(this Worksheet p_Worksheet, string p_Name) => XLWorksheet.DefinedNameExists(p_Worksheet, p_Name);
		internal static void DefinedNameDeleteIfExists(this Worksheet p_Worksheet, string p_Name) => XLWorksheet.DefinedNameDeleteIfExists(p_Worksheet, p_Name);
		/// <summary>
		/// By default the defined name is created hidden.
		/// </summary>
		internal static void DefinedNameSetStringValue(this Worksheet p_Worksheet, string p_Name, string p_Value, bool p_Visible = false) => XLWorksheet.DefinedNameSetStringValue(p_Worksheet, p_Name, p_Value, p_Visible);
		internal static string DefinedNameGetStringValue(this Workbook p_Workbook, string p_Name, string p_DefaultValue = null) => XLWorkbook.DefinedNameGetStringValue(p_Workbook, p_Name, p_DefaultValue);
		internal static void DefinedNameSetStringValue(this Workbook p_Workbook, string p_Name, string p_Value, bool p_Visible = false) => XLWorkbook.DefinedNameSetStringValue(p_Workbook, p_Name, p_Value, p_Visible);
		internal static Workbook ParentWorkbook(this Worksheet p_Worksheet) => XLWorksheet.ParentWorkbook(p_Worksheet);
		internal static bool IsProtectedFromChangesViaCode(this Worksheet p_Worksheet) => XLWorksheet.IsProtectedFromChangesViaCode(p_Worksheet);
		internal static void DeleteSilently(this Worksheet p_Worksheet) => XLWorksheet.DeleteSilently(p_Worksheet);
		internal static bool Equivalent(this Worksheet p_Worksheet1, Worksheet p_Worksheet2) => XLWorksheet.Equivalent(p_Worksheet1, p_Worksheet2);
		/// <summary>
		/// The ref parameters pass straight through, so whatever the helper writes reaches the
		/// caller's variables.
		/// </summary>
		internal static void GetFrozenPanes(this Worksheet p_Worksheet, ref int p_SplitRow, ref int p_SplitColumn) => XLWorksheet.GetFrozenPanes(p_Worksheet, ref p_SplitRow, ref p_SplitColumn);
		/// <summary>
		/// Defaults ask for a local, relative address.
		/// </summary>
		internal static string GetWorkbookDequalifiedAddress(this Range p_Range, Workbook p_Context, bool p_LocalAddress = true, bool p_AbsoluteRange = false) =>
			XLRange.GetWorkbookDequalifiedAddress(p_Range, p_Context, p_LocalAddress, p_AbsoluteRange);
		internal static bool FormulaIsProtected(this Range p_Range) => XLRange.FormulaIsProtected(p_Range);
		internal static void SetAsSelection(this Range p_Range) => XLRange.SetAsSelection(p_Range);

		internal static DXMenuItem AddMenuItem(this DXPopupMenu p_Menu, string p_Caption, EventHandler p_Handler) => DXPopupMenuUtil.AddMenuItem(p_Menu, p_Caption, p_Handler);
		/// <summary>
		/// The checked state is passed through for the new item.
		/// </summary>
		internal static DXMenuCheckItem AddCheckMenuItem(this DXPopupMenu p_Menu, string p_Caption, EventHandler p_Handler, bool p_Checked) =>
			DXPopupMenuUtil.AddCheckMenuItem(p_Menu, p_Caption, p_Handler, p_Checked);

		/// <summary>Adds a visible unbound column whose caption is its name; width 0 keeps the default width.</summary>
		internal static GridColumn AddUnboundGridColumn(this GridView p_GridView, string p_Name, int width = 0)
		{
			// The helper's defaults, which C# cannot leave out for its ByRef parameters.
			bool allowFilter = false, allowResize = true;
			// The name serves as both the field name and the caption; the ref locals are discarded
			// after the call, so any value the helper writes to them is not returned.
			return DXGridUtil.AddUnboundGridColumn(p_GridView, p_Name, p_Name, UnboundColumnType.Object, width, false, false, false, false, false,
				ref allowFilter, ref allowResize, false, default(DevExpress.Utils.HorzAlignment), default(DevExpress.Utils.HorzAlignment), true, false, false);
		}
	}
}
