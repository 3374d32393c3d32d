using Galvator.DT.Core;
using Galvator.DT.CoreUI;
using Galvator.DT.Native;
using Galvator.DT.Reporting;
using Galvator.DT.Simulation;
using Galvator.DT.XLUtil;
using Galvator.Risk.Main;
using Galvator.Risk.Schedule;
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Excel = Microsoft.Office.Interop.Excel;

namespace Galvator.Risk.SRA
{
	internal class TaskWorksheet : ISRAWorksheet
	{
		#region Abstract Methods

		/// <summary>
		/// Gets the original schedule columns.
		/// </summary>
		/// <param name="p_sraSchedule">The <see cref="SRASchedule"/> instance.</param>
		/// <returns>An array of <see cref="ColumnAttribute"/> instances.</returns>
		internal override ColumnAttribute[] GetOriginalColumns(SRASchedule p_sraSchedule) =>
			p_sraSchedule.Settings.ScheduleColumnList.g_Items
			 .Where(x => x.CalculationType == CalculationType.OriginalFile)
			 .ToArray();

		/// <summary>
		/// Gets the input schedule columns.
		/// </summary>
		/// <param name="p_sraSchedule">The <see cref="SRASchedule"/> instance.</param>
		/// <returns>An array of <see cref="ColumnAttribute"/> instances.</returns>
		internal override ColumnAttribute[] GetInputColumns(SRASchedule p_sraSchedule) =>
			p_sraSchedule.Settings.ScheduleColumnList.g_Items
				.Where(x => x.CalculationType == CalculationType.Input)
				.ToArray();

		/// <summary>
		/// Gets the output schedule columns.
		/// </summary>
		/// <param name="p_sraSchedule">The <see cref="SRASchedule"/> instance.</param>
		/// <returns>An array of <see cref="ColumnAttribute"/> instances.</returns>
		internal override ColumnAttribute[] GetOutputColumns(SRASchedule p_sraSchedule) =>
			p_sraSchedule.Settings.ScheduleColumnList.g_Items
				.Where(x => x.CalculationType == CalculationType.Output)
				.ToArray();

		/// <summary>
		/// Gets the number of records.
		/// </summary>
		/// <param name="p_sraSchedule">The <see cref="SRASchedule"/> instance.</param>
		/// <returns>The count.</returns>
		internal override int GetRecordCount(SRASchedule p_sraSchedule) =>
			p_sraSchedule.Schedule.Tasks.Count;

		#endregion Abstract Methods

		internal TaskWorksheet(RiskContext p_Context, ScheduleWorksheetType p_WSType, Excel.Workbook p_Workbook, string p_SheetName, Excel.XlSheetVisibility p_Visible = Excel.XlSheetVisibility.xlSheetVisible)
		: base(p_Context, p_WSType, p_Workbook, p_SheetName, p_Visible)
		{ }

		#region Worksheet Data Methods

		/// <summary>
		/// Inserts the data into the worksheet.
		/// </summary>
		/// <param name="p_sraSchedule">The <see cref="SRASchedule"/> instance.</param>
		/// <param name="p_Range">The <see cref="Range"/> where the data is to be inserted.</param>
		/// <param name="p_StepName">The step name.</param>
		/// <param name="p_MaxCountDelegate">The maximum count delegate.</param>
		/// <param name="p_CurrentCountDelegate">The current count delegate.</param>
		/// <param name="p_TextDelegate">The progress dialog steps display delegate.</param>
		/// <param name="p_GetCanceledDelegate">The get canceled delegate.</param>
		/// <param name="p_TaskColumns">The array of columns to be inserted.</param>
		internal override void InsertDataIntoWorksheet(SRASchedule p_sraSchedule, Excel.Range p_Range,
													   string p_StepName,
													   UpdateProgressCountDelegate p_MaxCountDelegate,
													   UpdateProgressCountDelegate p_CurrentCountDelegate,
													   UpdateProgressTextDelegate p_TextDelegate,
													   GetProgressCancelledDelegate p_GetCanceledDelegate,
													   ColumnAttribute[] p_TaskColumns)
		{
			// If the range is null there is no array to fill, so the method stops before reporting
			// any progress.
			if (p_Range == null)
			{
				throw new ArgumentException("Range");
			}
			p_TextDelegate?.Invoke(p_StepName);
			p_MaxCountDelegate?.Invoke(p_sraSchedule.Schedule.Tasks.Count);
			p_CurrentCountDelegate?.Invoke(1);

			// Progress is reported about every 1% of tasks. With fewer than 100 tasks the division
			// gives 0, so the step becomes the task count, which avoids a modulo by zero. For
			// example, 250 tasks gives a step of 2, and 40 tasks gives a step of 40.
			int increment = p_sraSchedule.Schedule.Tasks.Count / 100;
			if (increment == 0)
			{
				increment = p_sraSchedule.Schedule.Tasks.Count;
			}
			
			// All values are read into one array, filled in memory, and written back in a single
			// Value2 assignment. This avoids a COM call per cell. The array from Value2 is
			// 1-based, which is why the row and column counters start at 1.
			var data = (Array)(p_Range.Value2);

			int taskRow = 1;
			foreach (Risk.Schedule.ITask task in p_sraSchedule.Schedule.Tasks)
			{
				int taskCol = 1;
				foreach (ColumnAttribute col in p_TaskColumns)
				{
					data.SetValue(Utility.GetSRATaskFieldValue(p_sraSchedule.Schedule, task, col), taskRow, taskCol);
					++taskCol;
				}
				taskRow++;	

				// taskRow has already been advanced past the current task, so the reported count
				// is one ahead of the tasks filled so far.
				if (taskRow % increment == 0)
				{
					p_CurrentCountDelegate?.Invoke(taskRow);
					// Cancelling returns before the write-back, so none of the filled values reach
					// the sheet.
					if (p_GetCanceledDelegate != null && p_GetCanceledDelegate.Invoke())
                        return;
				}
			}

            p_Range.Value2 = data;

            // The final count is sent only when the end position falls on a step boundary.
            // Otherwise the last intermediate report stands.
            if (taskRow % increment == 0)
				p_CurrentCountDelegate?.Invoke(p_sraSchedule.Schedule.Tasks.Count);
		}

		#endregion Worksheet Data Methods



		// This region is for the methods that create and update the template worksheet 
		#region Template Worksheet Methods

		#region New Worksheet Template

		/// <summary>
		/// Creates the template worksheet.
		/// </summary>
		/// <param name="p_Schedule">The <see cref="SRASchedule"/> instance.</param>
		/// <param name="p_MaxCountDelegate">The delegate for setting the maximum count.</param>
		/// <param name="p_CurrentCountDelegate">The delegate for setting the current count.</param>
		/// <param name="p_TextDelegate">The dilog steps display delegate.</param>
		/// <param name="p_CancelDelegate">The delegate for retreiving the canceled state.</param>
		internal override void GenerateTemplateWorksheet(SRASchedule p_Schedule,
														 UpdateProgressCountDelegate p_MaxCountDelegate,
														 UpdateProgressCountDelegate p_CurrentCountDelegate,
														 UpdateProgressTextDelegate p_TextDelegate,
														 GetProgressCancelledDelegate p_CancelDelegate)
		{
			RiskContext context = p_Schedule.Context;
			context.DebugLog.WriteText(string.Format("SRA - {0} entered.", MethodBase.GetCurrentMethod().Name), false);
			var watch = new Stopwatch();
			watch.Start();
			InterfaceState state = null;
			bool isWorksheetProtected = false;

			try
			{
				state = XLApplication.SetInterfaceState(context.ExcelApplication, "", true, true, true, true, true, false);
				// Unprotection runs only if the sheet is protected against code changes. The flag
				// then records whether protection has to be restored in finally.
				isWorksheetProtected = XLWorksheet.IsProtectedFromChangesViaCode(ws) && context.ProtectedSheetManager.UnprotectSheet(ws);
				// All cells are unlocked first. Header cells are locked again later by
				// CreateTemplateHeaders before the sheet is protected.
				ws.Cells.Locked = false;
				// Unsupported columns are hidden before ModifyXLColumns, so their Visible flag
				// leads to their removal from the sheet.
				p_Schedule.Settings.TaskTableSettings.HideUnsupportedColumns(p_Schedule.ImportSettings.ScheduleType);
				IEnumerable<TaskColumn> insertedCols = null;
				IEnumerable<TaskColumn> deletedCols = null;
				// Columns must be placed before names and headers are created, because both read
				// each column's current sheet position.
				ModifyXLColumns(ws, p_Schedule.Settings.TaskTableSettings.Columns, ref insertedCols, ref deletedCols);
				CreateXLNames(p_Schedule);
				CreateTemplateHeaders(p_Schedule);
				p_Schedule.GenerateWorksheetContent("InsertingModelData", p_MaxCountDelegate, p_CurrentCountDelegate, p_TextDelegate, p_CancelDelegate);
				var templateCols = p_Schedule.TaskTemplateFields;
				p_TextDelegate?.Invoke("FormatModelData");
				p_MaxCountDelegate?.Invoke(templateCols.Count());
				int count = 0;
				p_CurrentCountDelegate?.Invoke(count);
				foreach (var task in templateCols)
				{
					// These column kinds carry data validation lists, so their formatting is
					// applied together with validation.
					bool hasValidation = ((task.ColumnName == Risk.Schedule.ColumnNames.TaskCriticality)
										 || Utility.IsDurationTaskColumn(task.ColumnName)
										 || Utility.IsListTaskColumn(task.ColumnName));
					Utility.SetFormatByColumn(ws, task, null, hasValidation, true, p_Schedule);
					p_CurrentCountDelegate?.Invoke(count);
					++count;
				}

				FormatTemplateTable(p_Schedule, true, true);
				// Protection and the stored password use the schedule's UniqueKey so that later
				// unprotect calls can find them.
				Utility.ProtectWorksheet(ws, p_Schedule.UniqueKey);
				var passwordStore = new ProtectedSheetInfo(p_Schedule.Context);
				passwordStore.StorePasswordInWorksheet(ws, p_Schedule.UniqueKey);
			}
			catch (Exception exc)
			{
				string failMessage = $"SRA - {MethodBase.GetCurrentMethod().Name} failed due to error: {exc.Message}";
				context.DebugLog.WriteText(failMessage, false);
				// The failure is logged and rethrown. The finally block still restores protection
				// and the interface state.
				throw;
			}
			finally
			{
				// Ensure the interface settings are restored
				if (isWorksheetProtected)
				{
					context.ProtectedSheetManager.RestoreSheetProtection(true);
				}
				state?.Restore(context.ExcelApplication, true);
				context.DebugLog.WriteText(string.Format("SRA - {0} finished. Total run-time: {1}", MethodBase.GetCurrentMethod().Name, watch.Elapsed.ToString("dd\\.hh\\:mm\\:ss\\.fff")), false);
			}
		}

		#endregion New Worksheet Template



		#region Update Worksheet Template

		/// <summary>
		/// Updates the template worksheet.
		/// </summary>
		/// <param name="p_NewSchedule">The new <see cref="SRASchedule"/> instance.</param>
		/// <param name="p_MaxCountDelegate">The delegate for setting the maximum count.</param>
		/// <param name="p_CurrentCountDelegate">The delegate for setting the current count.</param>
		/// <param name="p_TextDelegate">The dilog steps display delegate.</param>
		/// <param name="p_CancelDelegate">The delegate for retreiving the canceled state.</param>
		/// <param name="p_ChangeLog">The schedule changelog.</param>
		internal override void UpdateTemplateWorksheet(SRASchedule p_NewSchedule,
													   UpdateProgressCountDelegate p_MaxCountDelegate,
													   UpdateProgressCountDelegate p_CurrentCountDelegate,
													   UpdateProgressTextDelegate p_TextDelegate,
													   GetProgressCancelledDelegate p_CancelDelegate,
													   IEnumerable<ReimportChangeLog> p_ChangeLog)
		{
			RiskContext context = p_NewSchedule.Context;
			context.DebugLog.WriteText(string.Format("SRA - {0} entered.", MethodBase.GetCurrentMethod().Name), false);
			InterfaceState state = null;
			bool isWorksheetProtected = false;

			try
			{
				IEnumerable<int> insertedRows = null;
				IEnumerable<int> deletedRows = null;
				IEnumerable<int> updatedRows = null;
				IEnumerable<TaskColumn> insertedCols = null;
				IEnumerable<TaskColumn> deletedCols = null;
				state = XLApplication.SetInterfaceState(context.ExcelApplication, Utility.LocalizeExcelStatus(context, "UpdatingModel"), true, true, true, true, true, false);
				isWorksheetProtected = XLWorksheet.IsProtectedFromChangesViaCode(ws) && context.ProtectedSheetManager.UnprotectSheet(ws);
				p_NewSchedule.Settings.TaskTableSettings.HideUnsupportedColumns(p_NewSchedule.ImportSettings.ScheduleType);
				// Rows are changed before columns, because the change-log indices refer to row
				// positions on the sheet as it stands.
				bool rowUpdated = ModifyXLRows(ws, p_ChangeLog, ref insertedRows, ref deletedRows, ref updatedRows);
				bool colUpdated = ModifyXLColumns(ws, p_NewSchedule.Settings.TaskTableSettings.Columns, ref insertedCols, ref deletedCols);
				bool languageUpdated = Utility.CheckIfImportLanguageChanged(p_NewSchedule);

				Excel.Range updatedDataRange = null;
				if (rowUpdated)
				{
					p_TextDelegate?.Invoke("InsertingModelData");
					p_MaxCountDelegate?.Invoke(p_NewSchedule.Schedule.Tasks.Count);
					p_CurrentCountDelegate?.Invoke(1);

					CreateXLNames(p_NewSchedule);
					// Inserted rows receive full template data. Updated rows only have their
					// existing cells refreshed.
					updatedDataRange = XLRange.RowIndicesToRange(ws, insertedRows);
					if (updatedDataRange != null)
					{
						p_NewSchedule.CreateTemplateData(p_MaxCountDelegate, p_CurrentCountDelegate, p_CancelDelegate, updatedDataRange);
					}
					var updateRows = XLRange.RowIndicesToRange(ws, updatedRows);
					if (updateRows != null)
					{
						p_NewSchedule.UpdateTemplateCells(updateRows, false, true, null);
					}
					// Task IDs are renumbered after the row changes so that they match the new
					// order.
					Utility.UpdateTaskID(p_NewSchedule);
				}

				if (rowUpdated || colUpdated || languageUpdated)
				{
					int curr = 1;

					var templateCols = p_NewSchedule.TaskTemplateFields;
					p_TextDelegate?.Invoke("FormatModelData");
					p_MaxCountDelegate?.Invoke(templateCols.Count());
					p_CurrentCountDelegate?.Invoke(curr);

					if (!rowUpdated)
					{
						// Names were already rebuilt in the row branch. This covers column or
						// language changes without row changes.
						CreateXLNames(p_NewSchedule);
					}
					CreateTemplateHeaders(p_NewSchedule); // Set the Template Headers after the XLNames are defined
					TaskTemplateSettings templateSettings = p_NewSchedule.Settings.TaskTemplateSettings;
					foreach (var task in templateCols)
					{
						bool isImportLanguageChanged = false;
						// insertedCols is always assigned by ModifyXLColumns, so Contains is never
						// called on null here.
						if (insertedCols.Contains(task))
						{
							var xlTask = task.GetXLRange(ws);
							p_NewSchedule.UpdateTemplateCells(true, xlTask);

							// Only the intersection of a new column with new rows needs data
							// beyond the template cells. With no new rows nothing is left to fill.
							if (updatedDataRange != null && Utility.IsTaskColumnNeededByTemplateSettings(templateSettings, task))
							{
								p_NewSchedule.UpdateTemplateCells(false, ws.Application.Intersect(xlTask, updatedDataRange));
							}
						}
						else if(languageUpdated)
						{
							CustomTaskColumn customTask = task as CustomTaskColumn;
							if (customTask != null && customTask.CustomTaskColumnName == CustomTaskColumnNames.Distribution)
							{
								// Forcing ShowParamInfoChanged makes UpdateTemplateCells rewrite
								// the Distribution cells, so the labels follow the new language.
								templateSettings.DistributionTypeChanged = false;// Update the distribution type reflect changes of language
								templateSettings.ShowParamInfoChanged = true;
								p_NewSchedule.UpdateTemplateCells(false, task.GetXLRange(ws));
							}
							else
							{
								// This flag makes SetFormatByColumn rebuild the column's
								// validation lists in the new language.
								isImportLanguageChanged = languageUpdated;
							}
						}
						   
						Utility.SetFormatByColumn(ws, task, null, isImportLanguageChanged, insertedCols.Contains(task), p_NewSchedule);

						p_CurrentCountDelegate?.Invoke(curr);
						curr++;
					}
				}

				// Input links are refreshed on every update, whether or not rows or columns
				// changed.
				Utility.UpdateInputLinks(p_NewSchedule);
				FormatTemplateTable(p_NewSchedule, true, true);
			}
			catch (Exception exc)
			{
				string failMessage = $"SRA - {MethodBase.GetCurrentMethod().Name} failed due to error: {exc.Message}";
				context.DebugLog.WriteText(failMessage, false);
				throw;
			}
			finally
			{
				// Ensure the interface settings are restored
				if (isWorksheetProtected)
				{
					context.ProtectedSheetManager.RestoreSheetProtection(false);
				}
				state?.Restore(context.ExcelApplication, true);
                // A collection is forced so that COM range proxies created here are released
                // without waiting for a later garbage collection.
                GCUtil.CollectAndRunFinalizers();
				context.DebugLog.WriteText(string.Format("SRA - {0} finished.", MethodBase.GetCurrentMethod().Name), false);
			}
		}

		/// <summary>
		/// Updates the template worksheet columns.
		/// </summary>
		/// <param name="p_Schedule">The new <see cref="SRASchedule"/> instance.</param>
		/// <returns>A value indicating success.</returns>
		internal override bool UpdateTemplateColumns(SRASchedule p_Schedule)
		{
			RiskContext context = p_Schedule.Context;
			context.DebugLog.WriteText(string.Format("SRA - {0} entered.", 
				MethodBase.GetCurrentMethod().Name), false);
			InterfaceState state = null;
			bool isWorksheetProtected = false;

			try
			{
				var setting = p_Schedule.Settings;
				state = XLApplication.SetInterfaceState(context.ExcelApplication, 
					Utility.LocalizeExcelStatus(context, "UpdatingModel"), true, true, true, true, true, false);

				isWorksheetProtected = XLWorksheet.IsProtectedFromChangesViaCode(ws) && context.ProtectedSheetManager.UnprotectSheet(ws);

				IEnumerable<TaskColumn> insertedCols = null;
				IEnumerable<TaskColumn> deletedCols = null;

				bool colsUpdated = ModifyXLColumns(ws, setting.TaskTableSettings.Columns, ref insertedCols, ref deletedCols);
				if (colsUpdated)
				{
					CreateXLNames(p_Schedule);  // Columns Added/Deleted need to refresh Excel Defined Names.
					CreateTemplateHeaders(p_Schedule); // Set the Template Headers after the XLNames are defined

					foreach (TaskColumn col in insertedCols)
					{
						p_Schedule.UpdateTemplateCells(true, col.GetXLRange(ws));
					}
				}

				foreach (TaskColumn col in p_Schedule.TaskTemplateFields)
				{
					Utility.SetFormatByColumn(ws, col, null, false, insertedCols.Contains(col), p_Schedule);
				}

				var newSetting = setting.TaskTableSettings;
				// The previous table settings are read back from the workbook so they can be
				// compared with the new ones. Rows are regrouped only when grouping is on and has
				// changed.
				var oldSetting = new TaskTableSettings(p_Schedule.m_SRAMain, true);
				oldSetting.ReadFromWorkbook(p_Schedule.Workbook);
				var enableRowGroupingChanged = !(oldSetting.EnableRowGrouping == newSetting.EnableRowGrouping);
				var maxRowGroupLevelChanged = !(oldSetting.MaxRowGroupLevel == newSetting.MaxRowGroupLevel);
				if ((enableRowGroupingChanged || maxRowGroupLevelChanged) && newSetting.EnableRowGrouping)
				{
					Utility.SetFormatByRows(p_Schedule);
				}

				// The theme is reapplied only when the column layout changed, but panes are always
				// refrozen.
				FormatTemplateTable(p_Schedule, colsUpdated, true);
			}
			catch (Exception exc)
			{
				string failMessage = $"SRA - {MethodBase.GetCurrentMethod().Name} failed due to error: {exc.Message}";
				context.DebugLog.WriteText(failMessage, false);
				throw;
			}
			finally
			{
				// Ensure the interface settings are restored
				if (isWorksheetProtected)
				{
					context.ProtectedSheetManager.RestoreSheetProtection(false);
				}
				state?.Restore(context.ExcelApplication, true);
                GCUtil.CollectAndRunFinalizers();
				context.DebugLog.WriteText(string.Format("SRA - {0} finished.", MethodBase.GetCurrentMethod().Name), false);
			}

			return true;
		}


		#endregion Update Worksheet Template



		#region Template Worksheet Support Methods

		/// <summary>
		/// Updates the template worksheet columns.
		/// </summary>
		/// <param name="p_Context">The application context.</param>
		/// <param name="p_Settings">The new <see cref="SRASettings"/> instance.</param>
		/// <returns>A value indicating success.</returns>
		internal bool UpdateTemplateColumns(RiskContext p_Context, SRASettings p_Settings)
		{
			p_Context.DebugLog.WriteText(string.Format("SRA - {0} entered.",
				MethodBase.GetCurrentMethod().Name), false);
			InterfaceState state = null;
			bool isWorksheetProtected = false;

			try
			{
				state = XLApplication.SetInterfaceState(p_Context.ExcelApplication,
					Utility.LocalizeExcelStatus(p_Context, "UpdatingModel"), true, true, true, true, true, false);

				isWorksheetProtected = XLWorksheet.IsProtectedFromChangesViaCode(ws) && p_Context.ProtectedSheetManager.UnprotectSheet(ws);
				
				IEnumerable<TaskColumn> insertedCols = null;
				IEnumerable<TaskColumn> deletedCols = null;
				ModifyXLColumns(ws, p_Settings.TaskTableSettings.Columns, ref insertedCols, ref deletedCols);

				// Only visible columns make up the template, in settings order. This matches the
				// placement ModifyXLColumns has just done.
				var templateCols = p_Settings.TaskTableSettings.Columns.Where(x => x.Visible);

				// Rows 1-2 hold the band and name headers, and row 3 is the single template row.
				var xlHeaderRange = ws.Range["A1", (object)ws.Cells[2, templateCols.Count()]];
				var xlTemplateRange = ws.Range["A3", (object)ws.Cells[3, templateCols.Count()]];

				CreateXLNames(p_Settings.TaskInternalWS.ws, xlTemplateRange, templateCols);
				CreateTemplateHeaders(p_Context, xlHeaderRange, templateCols);

				foreach (TaskColumn col in templateCols)
				{
					// No schedule is passed here, so SetFormatByColumn runs without schedule
					// context.
					Utility.SetFormatByColumn(ws, col, null, false, insertedCols.Contains(col), null); 
				}

				FormatTemplateTable(p_Settings, xlHeaderRange, xlTemplateRange, true, true);
			}
			catch (Exception exc)
			{
				string failMessage = $"SRA - {MethodBase.GetCurrentMethod().Name} failed due to error: {exc.Message}";
				p_Context.DebugLog.WriteText(failMessage, false);
				throw;
			}
			finally
			{
				// Ensure the interface settings are restored
				if (isWorksheetProtected)
				{
					p_Context.ProtectedSheetManager.RestoreSheetProtection(false);
				}
				state?.Restore(p_Context.ExcelApplication, true);
                GCUtil.CollectAndRunFinalizers();
			}
			return true;
		}


		/// <summary>
		/// Creates the XL names.
		/// </summary>
		/// <param name="p_Data">The data.</param>
		/// <param name="p_TaskCols">The task columns.</param>
		internal static void CreateXLNames(Excel.Worksheet p_InternalWS, Excel.Range p_Data, IEnumerable<TaskColumn> p_TaskCols)
		{
			Excel.Worksheet ws = p_Data.Worksheet;
			TaskColumn[] cols = p_TaskCols.ToArray();
			// The UsePercentComplete name is defined locally on the template sheet as a formula
			// into the internal settings sheet.
			string formula = string.Format("={0}!{1}_{2}", "ro_SRA_Main", "__SRA_ScheduleSettings", "UsePercentComplete");
			XLWorksheet.DefinedNameSetLocalFormula(ws, "UsePercentComplete", formula, true);

			for (int i = 0; i < cols.Length; i++)
			{
				var col = cols[i];
				// Each column's stored range is bound to its position in p_Data, so the column
				// order must match the sheet order.
				col.SetXLRange(p_Data.Columns[i + 1]);
				Utility.SetReferenceName(p_InternalWS, ws, col.ColumnName, false);
				Utility.SetReferenceName(p_InternalWS, ws, col.ColumnName, true);
			}

			// TaskID, TaskName and TaskType are always given reference names, even when their
			// columns are hidden. TaskType additionally uses the input-range variant.
			Risk.Schedule.ColumnNames[] requiredCols = { Risk.Schedule.ColumnNames.TaskID, Risk.Schedule.ColumnNames.TaskName, Risk.Schedule.ColumnNames.TaskType };
			foreach (Risk.Schedule.ColumnNames item in requiredCols)
			{
				if (!cols.Any(x => x.ColumnName == item))
				{
					bool isRangeInputType = (item == Risk.Schedule.ColumnNames.TaskType);
					Utility.SetReferenceName(p_InternalWS, ws, item, isRangeInputType);
				}
			}
		}

		/// <summary>
		/// Creates the XL names.
		/// </summary>
		/// <param name="p_sraSchedule">The <see cref="SRASchedule"/>instance.</param>
		internal static void CreateXLNames(SRASchedule p_sraSchedule)
		{
			Excel.Worksheet ws = p_sraSchedule.Settings.TaskInternalWS.ws;
			Excel.Range data = p_sraSchedule.TemplateRange;
			TaskColumn[] cols = p_sraSchedule.TaskTemplateFields;
			CreateXLNames(ws, data, cols);
		}

		/// <summary>
		/// Modifies the XL rows according to the <param name="p_ChangeLog"></param>.
		/// </summary>
		/// <param name="p_Worksheet">The Excel worksheet.</param>
		/// <param name="p_ChangeLog">Changes to the schedule.</param>
		/// <param name="p_InsertedRows">Inserted rows.</param>
		/// <param name="p_DeletedRows">Deleted rows.</param>
		/// <param name="p_UpdatedRows">Updated rows.</param>
		/// <returns>Returns whether changes have been made or not.</returns>
		internal static bool ModifyXLRows(Excel.Worksheet p_Worksheet, IEnumerable<ReimportChangeLog> p_ChangeLog,
			ref IEnumerable<int> p_InsertedRows, ref IEnumerable<int> p_DeletedRows, ref IEnumerable<int> p_UpdatedRows)
		{
			// An empty or null change log means nothing changes on the sheet. In that case the out
			// parameters are left as the caller passed them.
			if(p_ChangeLog == null || p_ChangeLog.Count() == 0)
			{
				return false;
			}

			// The Name column range (always on the template) locates the first data row. Its row number
			// converts change-log indices into worksheet rows.
			Excel.Range start = Utility.GetRangeByColumnName(p_Worksheet, Risk.Schedule.ColumnNames.Name, CalculationType.OriginalFile);
			List<int> insertRows = new List<int>();
			List<int> updateRows = new List<int>();
			List<int> deleteRows = new List<int>();
			// Change-log indices are offsets from the template start row. For example, if
			// start.Row is 3, a task at IndexNew 5 maps to worksheet row 8.
			int offset = start.Row; // removes 2 header rows

			foreach (ReimportChangeLog log in p_ChangeLog)
			{
				switch (log.Action)
				{
					case ReimportAction.Add:
						insertRows.Add(log.IndexNew + offset);
						break;
					case ReimportAction.Update:
						updateRows.Add(log.IndexNew + offset);
						break;
					case ReimportAction.Delete:
						// Deleted rows use IndexOld because they refer to the layout before
						// re-import. Inserted and updated rows use IndexNew, the layout after
						// re-import.
						deleteRows.Add(log.IndexOld + offset);
						break;
				}
			}

			// All deleted rows are removed in one multi-area Delete rather than one at a time.
			// Deleting them one by one would shift the rows after each one and invalidate the
			// indices still pending.
			Excel.Range delRange = XLRange.RowIndicesToRange(p_Worksheet, deleteRows);
			if (delRange != null)
			{
				if (!(bool)delRange.Delete())
				{
					throw new PalDisplayableException("Failed to delete rows: " + delRange.AddressLocal[Missing.Value, Missing.Value, Excel.XlReferenceStyle.xlA1, Missing.Value, Missing.Value]);
				}
			}

			// Inserts run only after the deletions, because the change-log new indices describe
			// the final row layout. The insert addresses are taken in ascending order, so each
			// inserted row lands at its final position once the earlier ones exist.
			var rows = Galvator.DT.XLUtil.XLRange.RowIndicesToArrayOfAddresses(insertRows);
			foreach (string row in rows)
			{
				var range = p_Worksheet.Range[row];
				if (!XLRange.InsertBlankRows(range))
				{
					throw new PalDisplayableException("Failed to insert rows: " + range.AddressLocal[Missing.Value, Missing.Value, Excel.XlReferenceStyle.xlA1, Missing.Value, Missing.Value]);
				}
				// Newly inserted rows are unlocked so that users can edit them once the sheet is
				// re-protected.
				p_Worksheet.Range[row].EntireRow.Locked = false;
			}

			p_InsertedRows = insertRows;
			p_DeletedRows = deleteRows;
			p_UpdatedRows = updateRows;

			return insertRows.Count > 0 || deleteRows.Count > 0 || updateRows.Count > 0;
		}

		/// <summary>
		/// Modify XL columns according to the taskColumns passed in. Ensures the displayed columns on workbook are
		/// in the same order as the ones saved in <see cref="TaskTableSettings.Columns"/>
		/// </summary>
		/// <param name="p_Worksheet">The Excel worksheet.</param>
		/// <param name="p_TaskCols">The tasks modified.</param>
		/// <param name="p_InsertedCols">The columns that are inserted.</param>
		/// <param name="p_DeletedCols">The columns that are removed.</param>
		/// <returns>Returns whether the Named Range are to be reset or not.</returns>
		internal static bool ModifyXLColumns(Excel.Worksheet p_Worksheet, IEnumerable<TaskColumn> p_TaskCols,
			ref IEnumerable<TaskColumn> p_InsertedCols, ref IEnumerable<TaskColumn> p_DeletedCols)
		{
			List<TaskColumn> insertedCols = new List<TaskColumn>();
			List<TaskColumn> deletedCols = new List<TaskColumn>();
			bool isHeaderModified = false;

			// xlCol is the target 1-based sheet column for each visible column, in the order of
			// p_TaskCols. Hidden columns do not advance the counter because they are deleted.
			int xlCol = 0; // index counter for columns in Excel
			// Headers are merged over two rows and across bands. Any column that is moved or
			// inserted must be unmerged first, or the Cut/Insert fails on the merged area. The
			// flag records this so that the caller rebuilds headers.
			Action<Excel.Range> UnmergeHeaderCols = (Excel.Range x) =>
			{
				XLRange.Resize(x, 2, 1).UnMerge();
				isHeaderModified = true;
			};
			foreach (TaskColumn task in p_TaskCols)
			{
				Excel.Range xlColumn = task.GetXLRange(p_Worksheet);
				bool isCurrentlyOnWorksheet = xlColumn != null;

				if (task.Visible)
				{
					xlCol++;
					// Column: Move
					if (isCurrentlyOnWorksheet)
					{
						if (xlColumn.Column != xlCol)
						{
							UnmergeHeaderCols(xlColumn.EntireColumn);
							// Cut followed by Insert at the target column moves the whole column,
							// including data, formats and names, without overwriting the column
							// that is already there.
							xlColumn.EntireColumn.Cut();
							if (!(bool)p_Worksheet.Columns[xlCol].Insert())
							{
								throw new PalDisplayableException("Failed to move column: " + xlColumn.AddressLocal[Missing.Value, Missing.Value, Excel.XlReferenceStyle.xlA1, Missing.Value, Missing.Value]);
							}

							// Clear any validation from the old Columns only
							CustomTaskColumn customTask = task as CustomTaskColumn;
							if (customTask == null || customTask.CustomTaskColumnName != CustomTaskColumnNames.Distribution)
							{
								// The moved column's validation is cleared, except for the
								// Distribution column, whose validation list must survive the
								// move.
								xlColumn.Validation.Delete();
							}
						}
					}
					// Column: Insert
					else
					{
						if (!XLRange.InsertBlankColumns(p_Worksheet.Columns[xlCol]))
						{
							// xlColumn is null in this branch, so building this message itself
							// fails if the insert reports failure.
							throw new PalDisplayableException("Failed to insert column: " + xlColumn.AddressLocal[Missing.Value, Missing.Value, Excel.XlReferenceStyle.xlA1, Missing.Value, Missing.Value]);
						}
						xlColumn = (Excel.Range)p_Worksheet.Columns[xlCol];
						UnmergeHeaderCols(xlColumn);
						xlColumn.Locked = false;
						insertedCols.Add(task);
					}
				}
				else
				{
					// Column: Delete
					if (isCurrentlyOnWorksheet)
					{
						if (!(bool)xlColumn.EntireColumn.Delete())
						{
							throw new PalDisplayableException("Failed to delete column: " + xlColumn.AddressLocal[Missing.Value, Missing.Value, Excel.XlReferenceStyle.xlA1, Missing.Value, Missing.Value]);
						}
						deletedCols.Add(task);
						// The named range of a removed column is deleted so that stale names do
						// not point at #REF!.
						XLWorksheet.DefinedNameDeleteIfExists(p_Worksheet, task.NamedRange);
					}
				}
			}
			p_InsertedCols = insertedCols;
			p_DeletedCols = deletedCols;

			// A true result tells callers to rebuild defined names and headers. A pure reorder
			// also counts when it needed an unmerge.
			return isHeaderModified || insertedCols.Count > 0 || deletedCols.Count > 0 ;
		}

		/// <summary>
		/// Creates and sets the template header cells.
		/// </summary>
		/// <param name="p_Context">The application context.</param>
		/// <param name="p_Header">The <see cref="Excel.Range"/> object for the header.</param>
		/// <param name="p_TaskCols">The list of task columns.</param>
		/// <param name="p_TemplateType">The optional template type for the optimistic column header.</param>
		internal static void CreateTemplateHeaders(RiskContext p_Context, Excel.Range p_Header, IEnumerable<TaskColumn> p_TaskCols, TaskTemplateType? p_TemplateType = null)
		{
			Excel.Worksheet ws = p_Header.Worksheet;
			foreach (TaskColumn task in p_TaskCols)
			{
				// The header is written at each column's current sheet position, so the names must
				// already point there.
				string xlCol = Utility.GetExcelColumnName(task.GetXLRange(ws).Column);
				Excel.Range bandRange = ws.Range[xlCol + 1],
							nameRange = ws.Range[xlCol + 2];
				switch (task.ColumnName)
				{
					case Risk.Schedule.ColumnNames.Statistic:
					case Risk.Schedule.ColumnNames.TargetDate:
						bandRange.Value2 = Utility.LocalizeMiscTex(p_Context, "ColumnGroup_Risks");
						nameRange.Value2 = Utility.LocalizeEnumType(p_Context, task.ColumnName);
						break;

					case Risk.Schedule.ColumnNames.Custom:
						CustomTaskColumn ctc = (CustomTaskColumn)task;
						switch (ctc.CustomTaskColumnName)
						{
							case CustomTaskColumnNames.Optimistic:
								bandRange.Value2 = (p_TemplateType != null) ? Utility.LocalizeEnumType<TaskTemplateType>(p_Context, p_TemplateType.Value, false) : null;
								break;
							case CustomTaskColumnNames.Param1:
								bandRange.Value2 = Utility.LocalizeMiscTex(p_Context, "ColumnGroup_Parameters");
								break;
							//Truncation
							case CustomTaskColumnNames.TruncationMin:
								bandRange.Value2 = Utility.LocalizeMiscTex(p_Context, "ColumnGroup_Truncation");
								break;
							case CustomTaskColumnNames.Distribution:
								bandRange.Value2 = Utility.LocalizeEnumType(p_Context, ctc.CustomTaskColumnName);
								break;
						}
						nameRange.Value2 = Utility.LocalizeEnumType(p_Context, ctc.CustomTaskColumnName);
						break;

					default:
						bandRange.Value2 = Utility.LocalizeEnumType(p_Context, task.ColumnName);
						break;
				}
			}

			// Merge bands and names cell with known or same widths
			foreach (TaskColumn task in p_TaskCols)
			{
				switch (task.ColumnName)
				{
					case Risk.Schedule.ColumnNames.Statistic:
					case Risk.Schedule.ColumnNames.TargetDate:
					case Risk.Schedule.ColumnNames.Custom:
						// These columns belong to multi-column bands and are merged as groups
						// below, not as single cells.
						continue;
					default:
						string xlCol = Utility.GetExcelColumnName(task.GetXLRange(ws).Column);
						p_Header.Range[xlCol + 1, xlCol + 2].Merge();
						break;
				}
			}

			// Merge bands and names cell with known widths
			string colDistribution = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(ws, CustomTaskColumnNames.Distribution).Column),
				   colOptimistic = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(ws, CustomTaskColumnNames.Optimistic).Column),
				   colPessimistic = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(ws, CustomTaskColumnNames.Pessimistic).Column),

				   colParam1 = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(ws, CustomTaskColumnNames.Param1).Column),
				   colParam5 = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(ws, CustomTaskColumnNames.Param5).Column),

				   colTruncationMin = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(ws, CustomTaskColumnNames.TruncationMin).Column),
				   colTruncationMax = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(ws, CustomTaskColumnNames.TruncationMax).Column),

				   // The Risks band (Statistic/Target Date) is there only when the column set holds those columns.
				   colStatistic = Utility.GetRangeByColumnName(ws, Risk.Schedule.ColumnNames.Statistic, CalculationType.OriginalFile) is Excel.Range rStatistic ? Utility.GetExcelColumnName(rStatistic.Column) : null,
				   colTargetDate = Utility.GetRangeByColumnName(ws, Risk.Schedule.ColumnNames.TargetDate, CalculationType.OriginalFile) is Excel.Range rTargetDate ? Utility.GetExcelColumnName(rTargetDate.Column) : null;

			p_Header.Range[colDistribution + 1, colDistribution + 2].Merge();

			p_Header.Range[colOptimistic + 1, colPessimistic + 1].Merge();
			p_Header.Range[colParam1 + 1, colParam5 + 1].Merge();

			//Truncation renaming
			p_Header.Range[colTruncationMin + 1, colTruncationMax + 1].Merge();

			// Merge against the header version of the Statistic/Target Date columns
			if (colStatistic != null && colTargetDate != null) p_Header.Range[colStatistic + 1, colTargetDate + 1].Merge();

			ExcelReportThemes.ApplyThemeToTableTopHeader(p_Header);
			p_Header.Font.Bold = true;
			p_Header.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter;
			p_Header.WrapText = true;
			p_Header.Locked = true;
			// Row 2 is given the height of row 1 so that the two header rows match after wrapping.
			p_Header.Rows[2].RowHeight = p_Header.Rows[1].RowHeight;
		}

        /// <summary>
        /// Creates and sets the template header cells.
        /// </summary>
        /// <param name="p_sraSchedule">The <see cref="SRASchedule"/>instance.</param>
        internal static void CreateTemplateHeaders(SRASchedule p_sraSchedule)
		{
			TaskTemplateSettings setting = p_sraSchedule.Settings.TaskTemplateSettings;
			Excel.Range header = p_sraSchedule.TemplateHeaderRange;
			TaskColumn[] cols = p_sraSchedule.TaskTemplateFields;
			CreateTemplateHeaders(p_sraSchedule.Context, header, cols, setting.TemplateType);
		}

		/// <summary>
		/// Format the Template range and headers.
		/// </summary>
		/// <param name="p_Settings">The application <see cref="SRASettings"/> settings.</param>
		/// <param name="p_Header">The Excel header <see cref="Excel.Range"/>.</param>
		/// <param name="p_Data">The Excel data <see cref="Excel.Range"/>.</param>
		/// <param name="p_ApplyTheme">Whether to apply the Excel theme.</param>
		/// <param name="p_FreezeHeaders">Whether to freeze the header in place.</param>
		internal static void FormatTemplateTable(SRASettings p_Settings, Excel.Range p_Header, Excel.Range p_Data, bool p_ApplyTheme = false, bool p_FreezeHeaders = false)
		{
			Excel.Worksheet ws = p_Header.Worksheet;
			// The outside border is drawn around the header and data together.
			Excel.Range xlRange = XLRange.Union(p_Header, p_Data);

			// Apply the row group setting
			if (p_Settings.TaskTableSettings.EnableRowGrouping)
			{
				XLWorksheet.GroupRows(ws, Excel.XlSummaryRow.xlSummaryAbove);
			}
			else
			{
				XLWorksheet.UngroupRows(ws, p_Data);
			}

			// Apply the column group setting
			if (p_Settings.TaskTableSettings.EnableColumnGrouping)
			{
				XLWorksheet.GroupColumns(ws, Excel.XlSummaryColumn.xlSummaryOnLeft);
			}
			else
			{
				XLWorksheet.UngroupColumns(ws, p_Data);
			}

			// Apply visual theme
			if (p_ApplyTheme)
			{
				ExcelReportThemes.ApplyThemeToTableInterior(ref p_Data);
				ExcelReportThemes.ApplyThemeToTableOutsideBorder(xlRange);
			}

			// Apply frozen header row
			if (p_FreezeHeaders)
			{
				// Freeze panes at bottom of the header
				int panesTop = p_Header.Rows.Count;
				// Panes are frozen below the header rows and to the right of the visible fixed
				// columns. For example, 2 header rows and 3 fixed columns freeze at D3.
				int panesLeft = p_Settings.TaskTableSettings.Columns.Where(x => x.Visible).Where(x => x.IsFixed).Count();
				XLWorksheet.SetFrozenPanes(ws, panesTop, panesLeft);
			}
		}

		/// <summary>
		/// Format the <see cref="SRASchedule"/> Template range and headers.
		/// </summary>
		/// <param name="p_sraSchedule">The <see cref="SRASchedule"/>instance.</param>
		/// <param name="p_ApplyTheme">Whether to apply the Excel theme.</param>
		/// <param name="p_FreezeHeaders">Whether to freeze the header in place.</param>
		internal static void FormatTemplateTable(SRASchedule p_sraSchedule, bool p_ApplyTheme = false, bool p_FreezeHeaders = false)
		{
			var setting = p_sraSchedule.Settings;
			Excel.Range header = p_sraSchedule.TemplateHeaderRange;
			Excel.Range data = p_sraSchedule.TemplateRange;
			FormatTemplateTable(setting, header, data, p_ApplyTheme, p_FreezeHeaders);
		}

		#endregion Template Worksheet Support Methods

		#endregion Template Worksheet Methods
	}
}
