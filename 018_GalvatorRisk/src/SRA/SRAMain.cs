/*
 * Keeps one shared SRAMain per add-in that links Excel workbooks to in-memory SRASchedule objects,
 * held in m_SraSchedule and matched to a workbook by the key in the named cell __SRA_UniqueKey on
 * the hidden sheet ro_SRA_Main. Instance must be called before anything else, because it supplies
 * the RiskContext and window manager every other member uses. ImportSchedule builds the model
 * sheets, rewrites ro_SRA_Main with header, key and calculation block, and stores the source file
 * inside the workbook. GetSRASchedule later finds the schedule by key, or rebuilds it from those
 * records when it is not in memory. Excel's calculation reaches SRACalculate_FromExcel and then
 * SRACalculate, and both read OperationState and BypassSettingsCheck, which the import, settings,
 * report and simulation start/finish methods set and reset. The remaining members serve Gantt
 * windows, cell validation, copy and paste of task cells, sheet protection and telemetry.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Office.Interop.Excel;
using Galvator.DT.Core;
using Galvator.DT.CoreUI;
using Galvator.DT.Native;
using Galvator.DT.Simulation;
using Galvator.DT.Simulation.Excel;
using Galvator.DT.XLUtil;
using Galvator.Risk.Main;
using Galvator.Risk.Reporting;
using Galvator.Risk.Schedule;
using Workbook = Microsoft.Office.Interop.Excel.Workbook;
using Worksheet = Microsoft.Office.Interop.Excel.Worksheet;

namespace Galvator.Risk.SRA
{
	public partial class SRAMain : IDisposable
	{
		#region Variables

		/// <summary>
		/// Progress window of the operation now running (import, reimport or schedule rebuild). The
		/// progress lambdas passed to lower layers read this field on each call, so once a finally
		/// block has closed and nulled it, their updates and cancel checks see no window and do
		/// nothing. Only one such operation at a time can use it.
		/// </summary>
		private IMultiStepProgressWindow m_ProgressWindow;

		/// <summary>
		/// When true, SRACalculate does not reload the schedule settings from the workbook before
		/// calculating. PrepareForSimulationRun turns it on and FinishSimulationRun turns it off;
		/// DisplaySettingsDialog turns it on only while its dialog is open.
		/// </summary>
		public bool BypassSettingsCheck { get; set; }

		/// <summary>
		/// Name of the registry value, under the product's current-user root key, that holds the
		/// multi-thread cost calculation flag.
		/// </summary>
		private const string m_UseMultiThreadCalcRegistryKey = "Use Multi Thread Cost Calc";
		
		/// <summary>
		/// What the instance is doing now. ImportSchedule, ReimportSchedule, the simulation start
		/// and finish methods and the report method change it; SRACalculate_FromExcel reads it to
		/// choose whether to bypass the schedule calculation, and UpdateTemplateCells ignores cell
		/// edits unless it is Standard.
		/// </summary>
		private OperationState m_OperationState = OperationState.Standard;

		/// <summary>
		/// Source of the Gantt chart window controllers that the window update, selection and close
		/// handlers walk through.
		/// </summary>
		private AddinWindowManager WindowManager { get; set; }

		/// <summary>
		/// Replaced on every call to Instance, so the context of the most recent caller is the one
		/// all members use.
		/// </summary>
		internal RiskContext Context { get; private set; }

		public OperationState OperationState
		{
			get => m_OperationState;
			set => m_OperationState = value;
		}

		/// <summary>
		/// Set from outside; while true, UpdateTemplateCells returns at once for every cell.
		/// </summary>
		public bool PreventTemplateCellUpdates { get; set; }

		/// <summary>
		/// Schedules held in memory, at most one per key. NewScheduleObject and
		/// ReconstituteSchedule add to it; RemoveSchedule and CleanupSchedules take schedules out.
		/// </summary>
		private List<SRASchedule> m_SraSchedule = new List<SRASchedule>();

		/// <summary>
		/// Range copied by the last successful CopyModelTasks or CopySpecial; PasteModelTasks does
		/// nothing until both this and m_CopySettings are set.
		/// </summary>
		private Range m_CopiedRange;

		/// <summary>
		/// Column choices saved together with m_CopiedRange, used by PasteModelTasks to skip
		/// unselected columns.
		/// </summary>
		private CopySettings m_CopySettings;

		/// <summary>
		/// Singleton implementation
		/// </summary>
		private static SRAMain s_Instance = null;
		
		/// <summary>
		/// Thread locker object
		/// </summary>
		private static readonly object s_Padlock = new object();

		protected SRAMain()
		{
			// force the singleton creation
		}
		#endregion

		#region Implementation

		/// <summary>
		/// Creates the instance on the first call, inside the lock so two threads cannot both
		/// create it. Every call then rebinds Context and WindowManager to the arguments. A null
		/// context raises ArgumentException and a null window manager NullReferenceException, both
		/// before the lock is taken.
		/// </summary>
		public static SRAMain Instance(RiskContext p_Context, AddinWindowManager p_WindowManager)
		{
			if (p_Context == null)
			{
				throw (new ArgumentException("RiskContext"));
			}
			if (p_WindowManager == null)
			{
				throw (new NullReferenceException("WindowManager"));
			}

			lock (s_Padlock)
			{
				if (s_Instance == null)
				{
					s_Instance = new SRAMain();
				}
				s_Instance.Context = p_Context;
				s_Instance.WindowManager = p_WindowManager;
				return s_Instance;
			}
		}

		public void Dispose()
		{
		}

		/// <summary>
		/// A workbook is treated as SRA only when the sheet ro_SRA_Main exists and holds the
		/// defined name __SRA_UniqueKey. ClearSchedule deletes that name, so a cleared workbook
		/// stops counting as SRA although the sheet stays.
		/// </summary>
		public static bool IsSRAWorkbook(Workbook p_Workbook)
		{
			Worksheet worksheet = Utility.GetSRASheetByName(p_Workbook, "ro_SRA_Main");
			if (worksheet == null)
			{
				return false;
			}
			return worksheet.DefinedNameExists("__SRA_UniqueKey");
		}

		/// <summary>
		/// Number of schedules in memory, or 0 when the list is null.
		/// </summary>
		public int Count()
		{
			if (m_SraSchedule != null)
			{
				return m_SraSchedule.Count;
			}
			return 0;
		}

		/// <summary>
		/// Removes every in-memory schedule whose key is not held by any known SRA workbook.
		/// Example: with three schedules and only the middle one's workbook gone, it is removed at
		/// i = 1, i drops to 0 and the loop increment brings it back to 1, so the schedule that
		/// moved into slot 1 is still checked.
		/// </summary>
		public void CleanupSchedules()
		{
			for (int i = 0; i < m_SraSchedule.Count; i++)
			{
				bool keep = false;
				foreach (RiskWorkbook known in Context.KnownWorkbooks)
				{
					// RetrieveUniqueKey is read again for each known workbook, so the comparison
					// uses the key currently in the sheet.
					if (IsSRAWorkbook(known.Workbook) && m_SraSchedule[i].UniqueKey == RetrieveUniqueKey(known.Workbook))
					{
						keep = true;
						break;
					}
				}
				if (!keep)
				{
					m_SraSchedule.RemoveAt(i);
					i--;
				}
			}
		}

		/// <summary>
		/// Reads the key through Value2 of the named cell __SRA_UniqueKey on ro_SRA_Main; null when
		/// that sheet is missing.
		/// </summary>
		private string RetrieveUniqueKey(Workbook p_Workbook)
		{
			Worksheet worksheet = Utility.GetSRASheetByName(p_Workbook, "ro_SRA_Main");
			if (worksheet == null)
			{
				return null;
			}
			return worksheet.DefinedNameGetRange("__SRA_UniqueKey").Value2;
		}

		/// <summary>
		/// Walks every open workbook, rebuilding schedules where needed, and calls
		/// Worksheet.Unprotect on each SRA template sheet with that schedule's unique key as the
		/// argument.
		/// </summary>
		public void Test_Unprotect()
		{
			foreach (Workbook workbook in Context.ExcelApplication.Workbooks)
			{
				SRASchedule schedule = GetSRASchedule(workbook, true, System.Reflection.MethodBase.GetCurrentMethod().Name);
				if (schedule != null)
				{
					schedule.Settings.TaskTemplateWS.ws.Unprotect(schedule.UniqueKey);
				}
			}
		}

		/// <summary>
		/// Asks the active workbook's schedule for Gantt report data for result index 0, with
		/// percentiles 0.5 and 0.95 and mean statistics for both dates; the list and the flag it
		/// returns are not kept.
		/// </summary>
		public void Test_GetProbabilisticReportData()
		{
			SRASchedule schedule = GetSRASchedule(Context.ExcelApplication.ActiveWorkbook, true, System.Reflection.MethodBase.GetCurrentMethod().Name);
			bool invalidSimulationData = false;
			schedule?.Schedule.GanttTasksReport(0, out invalidSimulationData, .5, .95, DistributionStatistic.Mean, DistributionStatistic.Mean);
		}

		/// <summary>
		/// Flips the flag by reading the effective value and writing its negation. When the root
		/// key string is empty the effective value is false, so the toggle writes true.
		/// </summary>
		public static void ToggleMultiThreadCalc(RiskContext p_Context)
		{
			bool newValue = !WillMultiThreadCalcBeUsed(p_Context);
			RegistryUtil.WriteValue(ProductInfo.get_RootRegistryKey(p_Context.Product, p_Context.Version.Major, RegistryBranch.CurrentUser), m_UseMultiThreadCalcRegistryKey, newValue);
		}

		/// <summary>
		/// False when the product's root key string is null or empty; otherwise the stored value
		/// converted to bool, with true passed as the default argument to ReadValue.
		/// </summary>
		public static bool WillMultiThreadCalcBeUsed(RiskContext p_Context)
		{
			string regKey = ProductInfo.get_RootRegistryKey(p_Context.Product, p_Context.Version.Major, RegistryBranch.CurrentUser);
			return !string.IsNullOrEmpty(regKey) && Convert.ToBoolean(RegistryUtil.ReadValue(regKey, m_UseMultiThreadCalcRegistryKey, true));
		}

		#region Schedule Statistics

		/// <summary>
		/// Shows the active workbook's ScheduleStatistics as one "Name=value" line per field, each
		/// ended with "\n", in one application message. Without an active workbook it returns
		/// silently; without an SRA schedule it shows the NoSRAModelInTheWorkbook message.
		/// </summary>
		public void DisplayScheduleStatistics()
		{
			string outputString;

			const string newLine = "\n";

			Workbook workbook = Context.ExcelApplication.ActiveWorkbook;

			if (workbook == null)
			{
				return;
			}

			SRASchedule schedule = GetSRASchedule(workbook, true, System.Reflection.MethodBase.GetCurrentMethod().Name);

			if (schedule == null)
			{
				Context.DisplayAppMessage(Utility.LocalizeMessage(Context, "NoSRAModelInTheWorkbook")); 
				return;
			}

			outputString = "";
			ScheduleStatistics stats = schedule.ScheduleStatistics;
			outputString += $"FileExtension={stats.FileExtension + newLine}";
			outputString += $"ScheduleType={stats.ScheduleType.ToString() + newLine}";
			outputString += $"ScheduleAuditIssueCount={stats.ScheduleAuditIssueCount.ToString() + newLine}";
			outputString += $"PercentCompleteChecked={stats.PercentCompleteChecked.ToString() + newLine}";
			outputString += $"CalculateCriticalIndexChecked={stats.CalculateCriticalIndexChecked.ToString() + newLine}";
			outputString += $"CalculateCostChecked={stats.CalculateCostChecked.ToString() + newLine}";
			outputString += $"TaskCount={stats.TaskCount.ToString() + newLine}";
			outputString += $"SummaryCount={stats.SummaryCount.ToString() + newLine}";
			outputString += $"ResourceCount={stats.ResourceCount.ToString() + newLine}";
			outputString += $"LinkCount={stats.LinkCount.ToString() + newLine}";
			outputString += $"FinishToStartCount={stats.FinishToStartCount.ToString() + newLine}";
			outputString += $"StartToStartCount={stats.StartToStartCount.ToString() + newLine}";
			outputString += $"FinishToFinishCount={stats.FinishToFinishCount.ToString() + newLine}";
			outputString += $"StartToFinishCount={stats.StartToFinishCount.ToString() + newLine}";
			outputString += $"NonFlatWorkContourInProgressCount={stats.NonFlatWorkContourInProgressCount.ToString() + newLine}";
			outputString += $"InProgressTaskCount={stats.InProgressTaskCount.ToString() + newLine}";

			Context.DisplayAppMessage(outputString);
		}

		/// <summary>
		/// Writes the schedule file stored inside the active workbook back out through
		/// ReconstituteScheduleFile under the schedule's key and shows the path it returns.
		/// </summary>
		public void SRARecreateSourceFile()
		{
			string tempLocation;

			Workbook workbook = Context.ExcelApplication.ActiveWorkbook;

			if (workbook == null)
			{
				return;
			}

			SRASchedule schedule = GetSRASchedule(workbook, true, System.Reflection.MethodBase.GetCurrentMethod().Name);

			if (schedule == null)
			{
				Context.DisplayAppMessage(Utility.LocalizeMessage(Context, "NoSRAModelInTheWorkbook"));
				return;
			}

			tempLocation = ReconstituteScheduleFile(workbook, schedule.UniqueKey);

			Context.DisplayAppMessage("Schedule File location = " + tempLocation);
		}

		/// <summary>
		/// Lookup used by most members: finds the in-memory schedule whose key equals the
		/// workbook's __SRA_UniqueKey. If none matches and p_ReconstituteIfNotFound is set, the
		/// schedule is rebuilt from the workbook's serialization records and searched for again. A
		/// non-SRA workbook gives null with no rebuild.
		/// </summary>
		internal SRASchedule GetSRASchedule(Workbook p_wb, bool p_ReconstituteIfNotFound, string p_CallingLocation)
		{
			SRASchedule sraSchedule = null;
			if (IsSRAWorkbook(p_wb))
			{
				// The lambda re-reads the workbook's key for each schedule it compares.
				sraSchedule = m_SraSchedule.FirstOrDefault(schedule => schedule.UniqueKey == RetrieveUniqueKey(p_wb));

				if ((p_ReconstituteIfNotFound) && sraSchedule == null)
				{
					// p_CallingLocation is used only to label this debug log line.
					Context.DebugLog.WriteText("GetSRASchedule: " + p_wb.Name + " From: " + p_CallingLocation, false);

					// The context indexer gives the RiskWorkbook wrapper; when it is null no
					// rebuild is tried and null is returned.
					RiskWorkbook rwb = Context[p_wb];

					// Errors from the rebuild, such as a serialization major version mismatch, are
					// logged here and not rethrown, so callers just get a null schedule.
					try
					{
						if (rwb != null)
						{
							ReadSerializationRecordsFromWorkbook(rwb);
							sraSchedule = m_SraSchedule.FirstOrDefault(schedule => schedule.UniqueKey == RetrieveUniqueKey(p_wb));
						}
					}
					catch (Exception e)
					{
						Context.DebugLog.WriteText("Error: " + rwb.Workbook.Name + " - " + e.Message, false);
					}
				}
			}
			return sraSchedule;
		}

		#endregion

		#region Schedule Audit

		/// <summary>
		/// Opens the schedule audit dialog for the active workbook's schedule, passing false where
		/// ImportSchedule and ReimportSchedule pass true. Displayable errors are shown as messages
		/// instead of propagating.
		/// </summary>
		public void DisplayScheduleAuditDialog()
		{
			Workbook workbook = Context.ExcelApplication.ActiveWorkbook;

			if (workbook == null)
			{
				return;
			}

			SRASchedule schedule = GetSRASchedule(workbook, true, System.Reflection.MethodBase.GetCurrentMethod().Name);

			if (schedule == null)
			{
				Context.DisplayAppMessage(Utility.LocalizeMessage(Context, "NoSRAModelInTheWorkbook"));
				return;
			}

			try
			{
				SRAScheduleAuditDialogController.Display(Context, schedule, false, Utility.EvaluateAuditSettings, Utility.RetrieveLagThresholds, Utility.TimeUnitLocalizerWrapper, Utility.LocalizePredecessorDisplayWrapper);
			}
			catch (PalDisplayableException e)
			{
				Context.DisplayAppMessage(e.Message);
			}
		}

		#endregion

		#region Gantt Chart

		/// <summary>
		/// Opens a Gantt chart window in Standard mode for the active workbook's schedule. Without
		/// a workbook it returns silently, without a schedule it shows a message, and displayable
		/// errors while building the window are shown as messages.
		/// </summary>
		public void StandardGantt()
		{
			Workbook workbook = Context.ExcelApplication.ActiveWorkbook;

			if (workbook == null)
			{
				return;
			}

			SRASchedule schedule = GetSRASchedule(workbook, true, System.Reflection.MethodBase.GetCurrentMethod().Name);

			if (schedule == null)
			{
				Context.DisplayAppMessage(Utility.LocalizeMessage(Context, "NoSRAModelInTheWorkbook"));
				return;
			}

			try
			{
				GanttChartWindowController controller = new GanttChartWindowController(Context, this, WindowManager, GanttChartMode.Standard, schedule);
				controller.Display(null);
			}
			catch (PalDisplayableException e)
			{
				Context.DisplayAppMessage(e.Message);
			}
		}

		/// <summary>
		/// Same flow as StandardGantt; only the Probabilistic mode passed to the controller
		/// differs.
		/// </summary>
		public void ProbabilisticGantt()
		{
			Workbook workbook = Context.ExcelApplication.ActiveWorkbook;

			if (workbook == null)
			{
				return;
			}

			SRASchedule schedule = GetSRASchedule(workbook, true, System.Reflection.MethodBase.GetCurrentMethod().Name);

			if (schedule == null)
			{
				Context.DisplayAppMessage(Utility.LocalizeMessage(Context, "NoSRAModelInTheWorkbook"));
				return;
			}

			try
			{
				GanttChartWindowController controller = new GanttChartWindowController(Context, this, WindowManager, GanttChartMode.Probabilistic, schedule);
				controller.Display(null);
			}
			catch (PalDisplayableException e)
			{
				Context.DisplayAppMessage(e.Message);
			}
		}

		/// <summary>
		/// True for an SRA workbook known to the context when either stored simulation results
		/// contain this schedule's statistics sheet, or a simulation is running and results exist.
		/// &amp;&amp; binds tighter than ||, so the two cases are (HasSimulationResults &amp;&amp;
		/// ProbabilisticResultsExist) and (SimulationInProgress &amp;&amp; SimulationResults !=
		/// null).
		/// </summary>
		public bool IsProbabilisticDataAvailable()
		{
			Workbook workbook = Context.ExcelApplication?.ActiveWorkbook;

			if (workbook == null)
			{
				return false;
			}

			RiskWorkbook riskWorkbook = Context[workbook];
			return IsSRAWorkbook(workbook) && riskWorkbook != null && (riskWorkbook.HasSimulationResults && ProbabilisticResultsExist(workbook) ||
				(OperationState == OperationState.SimulationInProgress && Context.SimulationResults != null));
		}

		/// <summary>
		/// Looks in the native simulation results for the schedule's workbook name and then its
		/// statistics sheet name. Any failure on the way, such as no schedule, no results or a
		/// missing name, is caught and reported as false.
		/// </summary>
		public bool ProbabilisticResultsExist(Workbook p_Workbook)
		{
			bool exists = false;

			try
			{
				SRASchedule schedule = GetSRASchedule(p_Workbook, true, System.Reflection.MethodBase.GetCurrentMethod().Name);
				exists = Context.SimulationResults.NativeResults.Workbooks[schedule.Settings.WorkbookName].Worksheets[schedule.Settings.TaskStatisticsWS.Name] != null;
			}
			catch
			{
				exists = false;
			}

			return exists;
		}

		/// <summary>
		/// Refreshes every open Gantt window, whatever schedule or mode it shows.
		/// </summary>
		public void UpdateGanttWindows()
		{
			IEnumerable<GanttChartWindowController> windows = WindowManager.FindAllWindowsOfType<GanttChartWindowController>();
			foreach (GanttChartWindowController window in windows)
			{
				window.UpdateWindowAndRefreshData(false);
			}
		}

		/// <summary>
		/// Matches by reference, so only windows holding this exact SRASchedule object are
		/// returned, not ones with another object for the same key.
		/// </summary>
		internal IEnumerable<GanttChartWindowController> FindGanttChartsForSchedule(SRASchedule p_Schedule)
		{
			return WindowManager.FindAllWindowsOfType<GanttChartWindowController>().Where(c => ReferenceEquals(c.SRASchedule, p_Schedule));
		}
		#endregion

		#region Excel Selection Changed

		/// <summary>
		/// Forwards the selection change only to Gantt windows whose schedule belongs to the
		/// workbook of the new selection.
		/// </summary>
		public void ExcelSelectionChanged(Range p_NewSelection)
		{
			IEnumerable<GanttChartWindowController> windows = WindowManager.FindAllWindowsOfType<GanttChartWindowController>();
			foreach (GanttChartWindowController window in windows)
			{
				if (XLRange.ParentWorkbook(p_NewSelection) == window.SRASchedule.Workbook)
				{
					window.ExcelSelectionChanged();
				}
			}
		}

		#endregion

		/// <summary>
		/// Shows the settings dialog for the active workbook. With a loaded schedule its own
		/// settings object is edited; otherwise Utility.GetCurrentSRASettings supplies one, and
		/// settings are refreshed from the workbook whenever ro_SRA_Main already exists. Returns
		/// true only when the dialog is confirmed; displayable errors give a message and false.
		/// </summary>
		public bool DisplaySettingsDialog(SRASettingsDialogTab p_ActiveTab = SRASettingsDialogTab.General)
		{
			Workbook workbook = Context.ExcelApplication.ActiveWorkbook;

			if (workbook == null)
			{
				return false;
			}

			SRASchedule schedule = GetSRASchedule(workbook, true, System.Reflection.MethodBase.GetCurrentMethod().Name);

			bool exists = schedule != null;
			// The enum's zero value stands in when no schedule is loaded.
			ScheduleType scheduleType = exists ? schedule.ImportSettings.ScheduleType : 0;
			bool isNew = (Utility.GetSRASheetByName(workbook, "ro_SRA_Main") == null);
			SRASettings settings = exists ? schedule.Settings : Utility.GetCurrentSRASettings(this, isNew);
			if (!isNew)
			{
				settings.ReadFromWorkbook(workbook, false, false, false);
			}

			// The settings edited here can be the live schedule's; with the bypass on, a
			// recalculation during the dialog skips SRACalculate's ReadFromWorkbook and cannot
			// overwrite the edits. The previous value is restored in finally on every path.
			bool oldSetting = BypassSettingsCheck;
			BypassSettingsCheck = true;

			try
			{
				if (SRASettingsDialogController.Display(Context, settings, scheduleType, p_ActiveTab, false))
				{
					// cycle through template rows and reset fields if need be
					bool updateXLTemplate = false;
					// Three cases: a loaded schedule updates template columns from itself, an SRA
					// sheet without a loaded schedule updates from the context and settings, and a
					// new workbook updates nothing. Settings are written back only when
					// UpdateTemplateColumns reports a change.
					if (exists)
					{
						updateXLTemplate = settings.TaskTemplateWS.UpdateTemplateColumns(schedule);
					}
					else if (!isNew)
					{
						updateXLTemplate = settings.TaskTemplateWS.UpdateTemplateColumns(Context, settings);
					}

					if (updateXLTemplate)
					{
						settings.SaveToWorkbook(workbook, false, false, false);
					}

					return true;
				}
				else
				{
					return false;
				}
			}
			catch (PalDisplayableException e)
			{
				Context.DisplayAppMessage(e.Message);
				return false;
			}
			finally
			{
				BypassSettingsCheck = oldSetting;
			}
		}

		/// <summary>
		/// Rebuilds the workbook's schedule and, when its settings ask for a check on open, runs a
		/// silent reimport that prompts on any result. ReimportSchedule works on the active
		/// workbook, not on p_Workbook.
		/// </summary>
		public bool LoadSRAModel(Workbook p_Workbook)
		{
			if (p_Workbook == null)
			{
				return false;
			}

			SRASchedule schedule = GetSRASchedule(p_Workbook, true, System.Reflection.MethodBase.GetCurrentMethod().Name);

			if (schedule == null)
			{
				return false;
			}

			// Returns true once the schedule exists, whether or not the reimport succeeds.
			if (schedule.Settings.CheckForScheduleChangesOnWorkbookOpen)
			{
				ReimportSchedule(true, true);
			}

			return true;
		}

		/// <summary>
		/// Imports a schedule file into the active workbook or a new one. Dialogs come first
		/// (import settings, optional audit, Primavera time units, model definition); then, under a
		/// progress window, sheets are built, serialization records written, the schedule
		/// finalized, calculation functions prepared, tasks inserted and the source file stored in
		/// the workbook. Returns true whenever no exception escapes, including declines and
		/// cancels.
		/// </summary>
		public bool ImportSchedule()
		{
			Context.DebugLog.WriteText($"SRA - {System.Reflection.MethodBase.GetCurrentMethod().Name} entered.");
			Stopwatch stopwatcher = new Stopwatch();
			stopwatcher.Start();

			InterfaceState interfaceState = null;
			Workbook wb = Context.ExcelApplication.ActiveWorkbook;

			bool success = false;
			string uniqueKey = null;

			try
			{
				// Turn off UI events
				interfaceState = XLApplication.SetInterfaceState(Context.ExcelApplication, "", true, true, true, true, true);

				// While ImportInProgress, SRACalculate_FromExcel bypasses the schedule calculation
				// for recalculations triggered by building sheets, and UpdateTemplateCells ignores
				// edits; finally sets the state back to Standard.
				m_OperationState = OperationState.ImportInProgress;

				// An SRA workbook is offered as the target; any other active workbook defaults to
				// placement in a new workbook.
				SchedulePlacement placement = (IsSRAWorkbook(wb)) ? SchedulePlacement.ActiveWorkbook : SchedulePlacement.NewWorkbook;
				// Registry item "SRA0" holds the last imported file location, read here as the
				// dialog's start and written back once the dialog is confirmed.
				SRAImportSettings importSettings = new SRAImportSettings(this, ReadFromRegistry("SRA0"), placement);
				bool isNew = (Utility.GetSRASheetByName(wb, "ro_SRA_Main") == null);
				SRASettings settings = Utility.GetCurrentSRASettings(this, isNew);
				if (!isNew)
				{
					settings.ReadFromWorkbook(wb, true, true, true);
				}

				// The stopwatch is stopped around each dialog so the logged run-time counts work
				// only, not time spent waiting on the user.
				stopwatcher.Stop();
				if (SRAImportSettingsDialogController.Display(Context, ref importSettings, ref settings))
				{
					stopwatcher.Start();
					RegistryUtil.WriteValue(RegistryKey, "SRA0", importSettings.FileLocation);

					// The do...while(false) body runs once; each break jumps to the cancel check
					// after it, which is how declines and cancels leave the import.
					do
					{
						bool replaceDeclined = false;
						switch (importSettings.SchedulePlacement)
						{
							case SchedulePlacement.ActiveWorkbook:
								// Replacing an existing schedule needs the user's confirmation and
								// then a successful ClearSchedule on the active workbook; failure
								// of either ends the import.
								if (GetSRASchedule(wb, true, System.Reflection.MethodBase.GetCurrentMethod().Name) != null)
								{
									if (!Context.DisplayAppYesNoQuery(Utility.LocalizeMessage(Context, "ConfirmToReplaceSchedule")))
									{
										replaceDeclined = true;
										break;
									}

									if (!ClearSchedule())
									{
										replaceDeclined = true;
										break;
									}
								}
								break;
							case SchedulePlacement.NewWorkbook:
								// From here wb refers to the newly created workbook for all later
								// steps.
								wb = XLWorkbook.Create(Context.ExcelApplication);
								wb.Activate();
								break;
							default:
								throw new ArgumentOutOfRangeException("Placement");
						}

						if (replaceDeclined)
						{
							break;
						}

						XLApplication.SetStatusBar(Context.ExcelApplication, Utility.LocalizeExcelStatus(Context, "OpeningScheduleFile"));
						// NewScheduleObject has already added the schedule to m_SraSchedule, so
						// any later decline has to call RemoveSchedule with uniqueKey.
						SRASchedule schedule = NewScheduleObject(importSettings, settings);
						schedule.Settings = settings;
						uniqueKey = schedule.UniqueKey;

						XLApplication.ClearStatusBar(Context.ExcelApplication);

						// The audit, time-unit and model-definition dialogs all come before
						// CreateWorkSheets, so declining any of them only needs the in-memory
						// schedule removed; no sheets exist yet.
						if (importSettings.PerformAuditScan)
						{
							stopwatcher.Stop();
							XLApplication.SetStatusBar(Context.ExcelApplication, Utility.LocalizeExcelStatus(Context, "BuildingScheduleAudit"));
							if (!SRAScheduleAuditDialogController.Display(Context, schedule, true, Utility.EvaluateAuditSettings, Utility.RetrieveLagThresholds, Utility.TimeUnitLocalizerWrapper, Utility.LocalizePredecessorDisplayWrapper))
							{
								RemoveSchedule(uniqueKey);
								break;
							}

							stopwatcher.Start();
						}

						// Primavera imports get an extra dialog that edits importSettings by
						// reference.
						if (importSettings.ScheduleType == ScheduleType.PrimaveraP6)
						{
							stopwatcher.Stop();
							if (!SRAImportTimeUnitDialogController.Display(Context, ref importSettings))
							{
								RemoveSchedule(uniqueKey);
								break;
							}
							stopwatcher.Start();
						}

						stopwatcher.Stop();
						if (!SRAModelDefinitionDialogController.Display(Context, SRAModelDefinitionDialogDisplayMode.NewModel, settings.TaskTemplateSettings, settings.TaskTableSettings))
						{
							RemoveSchedule(uniqueKey);
							break;
						}
						stopwatcher.Start();

						// Seven top-level steps. Single-count UpdateProgress calls keep this
						// maximum, and UpdateStepProgress subdivides each step.
						m_ProgressWindow = ShowComplexProgressWindow(Utility.LocalizeMessage(Context, "Reading_Schedule"), Utility.LocalizeMessage(Context, "ImportSchedule_Reading"), p_Cancelable: true);
						UpdateProgress(7, 1, Utility.LocalizeMessage(Context, "Reading_Schedule"));
						UpdateStepProgress(1, 1, Utility.LocalizeMessage(Context, "Reading"));

						UpdateProgress(2, Utility.LocalizeMessage(Context, "Build_Worksheets"));
						UpdateStepProgress(3, 1, Utility.LocalizeMessage(Context, "Building_Worksheets"));
						// Builds the internal, statistics and template sheets and assigns them to
						// the settings. PersistSerializationRecordsToWorkbook then recreates
						// ro_SRA_Main with the key and must come before
						// PrepareCalculationFunctions, which writes into names it creates.
						CreateWorkSheets(wb, schedule);
						// check if cancel was selected
						if (m_ProgressWindow != null && m_ProgressWindow.Canceled)
						{
							break;
						}

						// persist the serialized data (Excel Table data and regenerated token)
						PersistSerializationRecordsToWorkbook(wb, schedule);

						// check if cancel was selected
						if (m_ProgressWindow != null && m_ProgressWindow.Canceled)
						{
							break;
						}

						// Settings are saved only after ro_SRA_Main has been deleted and recreated
						// above.
						settings.SaveToWorkbook(wb, true, false, false);
						importSettings.SaveToWorkbook(wb);

						UpdateProgress(3, Utility.LocalizeMessage(Context, "Reading_Tasks"));
						// The four lambdas forward maxima, counts, localized step text and the
						// cancel flag into SRASchedule_Finalize; true marks a new model and
						// uniqueKey names the storage sheet. On a cancel inside,
						// NewScheduleObject_Finalize cleans this schedule up itself because it is
						// still in m_SraSchedule.
						NewScheduleObject_Finalize(importSettings, schedule, wb, (p_Count) =>
						{
							if (m_ProgressWindow != null)
							{
								m_ProgressWindow.MaxStepCount = p_Count;
							}
						}, (p_Count) =>
						{
							if (m_ProgressWindow != null)
							{
								m_ProgressWindow.CurrentStepCount = p_Count;
							}
						}, (p_Text) =>
						{
							if (m_ProgressWindow != null)
							{
								m_ProgressWindow.ProgressStepText = Utility.LocalizeMessage(Context, p_Text);
							}
						}, () => m_ProgressWindow != null && m_ProgressWindow.Canceled, true, uniqueKey);
						// check if cancel was selected
						if (m_ProgressWindow != null && m_ProgressWindow.Canceled)
						{
							break;
						}

						UpdateProgress(4, Utility.LocalizeMessage(Context, "Preparing_Calculation_Functions"));
						PrepareCalculationFunctions(wb, schedule);

						// check if cancel was selected
						if (m_ProgressWindow != null && m_ProgressWindow.Canceled)
						{
							break;
						}

						UpdateProgress(5, Utility.LocalizeMessage(Context, "Finalizing_Worksheets"));
						InsertTasks(wb, schedule, (p_Count) => {
							if (m_ProgressWindow != null)
							{
								m_ProgressWindow.MaxStepCount = p_Count;
							}
						}, (p_Count) => {
							if (m_ProgressWindow != null)
							{
								m_ProgressWindow.CurrentStepCount = p_Count;
							}
						}, (p_Text) => {
							if (m_ProgressWindow != null)
							{
								m_ProgressWindow.ProgressStepText = Utility.LocalizeMessage(Context, p_Text);
							}
						}, () => m_ProgressWindow != null && m_ProgressWindow.Canceled);

						// check if cancel was selected
						if (m_ProgressWindow != null && m_ProgressWindow.Canceled)
						{
							break;
						}

						// Caches the template's Duration range, found by the defined name "__SRA_"
						// followed by ColumnNames.Duration.
						schedule.DurationRange = schedule.Settings.TaskTemplateWS.ws.DefinedNameGetRange($"__SRA_{ColumnNames.Duration}");

						UpdateProgress(6, Utility.LocalizeMessage(Context, "Saving_Data"));

						// package up the temp file as ole data store it in the Workbook
						string oleName = $"ro_SRA_{uniqueKey}";
						// The temp copy of the source file goes into workbook storage named
						// ro_SRA_ plus the key; ReconstituteScheduleFile reads it back under the
						// same key when the schedule has to be rebuilt.
						new ExcelInternalDataStorage().WriteFileIntoStorage(wb, importSettings.TempFileLocation, oleName, false);

						UpdateProgress(7, Utility.LocalizeMessage(Context, "Finished"));

						// Deletes visible sheets that Utility.IsWorksheetEmpty reports empty;
						// hidden sheets are left alone.
						foreach (Worksheet xlWs in wb.Sheets)
						{
							if (xlWs.Visible == XlSheetVisibility.xlSheetVisible && Utility.IsWorksheetEmpty(Context, xlWs))
							{
								xlWs.DeleteSilently();
							}
						}
						// Import telemetry is recorded only when every step above has run without
						// a break.
						RecordImportTelemetry(schedule.ScheduleStatistics);
					} while (false);
				}

				// did the user cancel the import?
				if (m_ProgressWindow != null && m_ProgressWindow.Canceled)
				{
					// Deletes the sheets built during this run, then CleanupSchedule removes the
					// schedule, ro_SRA_Main and the stored file. If Finalize already removed the
					// schedule, RemoveSchedule throws inside CleanupSchedule and its catch ends
					// that call quietly.
					Utility.DeleteSRASheetByName(wb, "ro_SRA_Model", false);
					Utility.DeleteSRASheetByName(wb, "Model", false);
					Utility.DeleteSRASheetByName(wb, "ro_SRA_Statistics", false);

					CleanupSchedule(wb, uniqueKey);
				}

				// Set on cancel and decline paths too; only an exception leaves it false.
				success = true;
			}


			catch (Exception e)
			{
				string errorString = $"SRA - {System.Reflection.MethodBase.GetCurrentMethod().Name} failed due to error: {e.Message}";
				Context.DebugLog.WriteText(errorString, false);
				Context.DisplayAppException(e, "Unable to import schedule.");
			}
			finally
			{
				// Runs on every path: restores Excel's interface state, closes and clears the
				// progress window, runs GCUtil.CollectAndRunFinalizers, resets the state to
				// Standard and logs the run time.
				interfaceState?.Restore(Context.ExcelApplication, true);
				if (m_ProgressWindow != null)
				{
					m_ProgressWindow.Close();
					m_ProgressWindow = null;
				}
				GCUtil.CollectAndRunFinalizers();
				m_OperationState = OperationState.Standard;
				// The format prints days.hours:minutes:seconds.milliseconds, for example
				// 00.00:01:23.456.
				Context.DebugLog.WriteText($"SRA - {System.Reflection.MethodBase.GetCurrentMethod().Name} finished. Total run-time: {stopwatcher.Elapsed:dd\\.hh\\:mm\\:ss\\.fff}");
			}

			return success;
		}

		/// <summary>
		/// Reads the active workbook's source file again and merges the differences into the
		/// existing model. p_Silent skips the reimport dialog and audit and requires an existing
		/// .MPP or .XER file; p_PromptOnAnyChanges makes detected changes, or none, ask the user.
		/// Any cancel throws OperationCanceledException, whose handler reloads both settings
		/// objects from the workbook to drop dialog edits, and the method returns false.
		/// </summary>
		public bool ReimportSchedule(bool p_Silent, bool p_PromptOnAnyChanges)
		{
			Context.DebugLog.WriteText($"SRA - {System.Reflection.MethodBase.GetCurrentMethod().Name} entered.");
			Stopwatch stopwatcher = new Stopwatch();
			stopwatcher.Start();

			InterfaceState interfaceState = null;
			SRAImportSettings importSettings = null;
			SRASettings settings = null;

			Workbook wb = Context.ExcelApplication.ActiveWorkbook;

			bool success = false;
			string uniqueKey = null;

			try
			{
				// Turn off UI events
				interfaceState = XLApplication.SetInterfaceState(Context.ExcelApplication, "", true, true, true, true, true);

				m_OperationState = OperationState.ImportInProgress;

				// A non-SRA workbook raises a displayable exception, reported by the general catch
				// below.
				if (!IsSRAWorkbook(wb))
				{
					throw new PalDisplayableException(Utility.LocalizeMessage(Context, "NonSRAActiveWorkbook"));
				}

				SRASchedule schedule = GetSRASchedule(wb, true, System.Reflection.MethodBase.GetCurrentMethod().Name);
				settings = schedule.Settings;
				importSettings = schedule.ImportSettings;
				uniqueKey = schedule.UniqueKey;

				if (p_Silent)
				{
					// The extension check ignores case: "Plan.mpp" gives ".MPP" after
					// ToUpperInvariant and passes, while any other extension fails even when the
					// file exists.
					string[] validExtenstions = {".MPP", ".XER"};

					// only reimport when the source file exists and has a supported extension
					if (!File.Exists(importSettings.FileLocation) || !validExtenstions.Contains(Path.GetExtension(importSettings.FileLocation).ToUpperInvariant()))
					{
						throw new PalDisplayableException(Utility.LocalizeMessage(Context, "NoFileToReimportFound"));
					}
				}
				else
				{
					stopwatcher.Stop();
					if (!SRAReimportSettingsDialogController.Display(Context, ref importSettings, ref settings))
					{
						throw new OperationCanceledException();
					}

					stopwatcher.Start();
				}

				XLApplication.SetStatusBar(Context.ExcelApplication, Utility.LocalizeExcelStatus(Context, "OpeningScheduleFile"));

				// NewScheduleObject adds the new object to m_SraSchedule, so it is removed at once
				// and only the existing model's schedule stays in memory.
				// NewScheduleObject_Finalize relies on this to skip its cancel cleanup, which
				// would otherwise delete the model's serialization sheet and stored file.
				SRASchedule newSchedule = NewScheduleObject(importSettings, settings);
				m_SraSchedule.Remove(newSchedule);
				newSchedule.Settings = settings;

				XLApplication.ClearStatusBar(Context.ExcelApplication);

				m_ProgressWindow = ShowComplexProgressWindow(Utility.LocalizeMessage(Context, "Reading_Schedule"), Utility.LocalizeMessage(Context, "ImportSchedule_Reading"), p_Cancelable: true);
				UpdateProgress(4, 1, Utility.LocalizeMessage(Context, "Reading_Schedule"));
				UpdateStepProgress(1, 1, Utility.LocalizeMessage(Context, "Reading"));

				// The existing schedule's key is passed for persistence, so the storage sheet name
				// matches the model already in the workbook, not the new object's own key.
				NewScheduleObject_Finalize(importSettings, newSchedule, wb, (p_Count) =>
				{
					if (m_ProgressWindow != null)
					{
						m_ProgressWindow.MaxStepCount = p_Count;
					}
				}, (p_Count) =>
				{
					if (m_ProgressWindow != null)
					{
						m_ProgressWindow.CurrentStepCount = p_Count;
					}
				}, (p_Text) =>
				{
					if (m_ProgressWindow != null)
					{
						m_ProgressWindow.ProgressStepText = Utility.LocalizeMessage(Context, p_Text);
					}
				}, () => m_ProgressWindow != null && m_ProgressWindow.Canceled, true, schedule.UniqueKey);

				// check if cancel was selected
				if (m_ProgressWindow != null && m_ProgressWindow.Canceled)
				{
					throw new OperationCanceledException();
				}

				// audit scan if requested
				if (!p_Silent && importSettings.PerformAuditScan)
				{
					stopwatcher.Stop();
					XLApplication.SetStatusBar(Context.ExcelApplication, Utility.LocalizeExcelStatus(Context, "BuildingScheduleAudit"));
					if (!SRAScheduleAuditDialogController.Display(Context, newSchedule, true, Utility.EvaluateAuditSettings, Utility.RetrieveLagThresholds, Utility.TimeUnitLocalizerWrapper, Utility.LocalizePredecessorDisplayWrapper))
					{
						throw new OperationCanceledException();
					}
					stopwatcher.Start();
				}

				// evaluate changes
				List<ReimportChangeLog> changeInfo = schedule.GetChangeLogDetails(newSchedule);
				// Added tasks are identified by their index in the new schedule and deleted tasks
				// by their index in the old one; Utility.AnyActiveTask checks both against the
				// existing schedule.
				IEnumerable<int> addedTasks = changeInfo.Where(x => x.Action == ReimportAction.Add).Select(x => x.IndexNew);
				IEnumerable<int> deletedTasks = changeInfo.Where(x => x.Action == ReimportAction.Delete).Select(x => x.IndexOld);

				bool newTasksExistInModel = Utility.AnyActiveTask(schedule, addedTasks);
				bool deletedTasksExistInModel = Utility.AnyActiveTask(schedule, deletedTasks);
				bool changesExist = changeInfo.Count > 0;

				// | binds tighter than &&, so this reads !changesExist && (!p_Silent |
				// p_PromptOnAnyChanges). Example: a silent run with p_PromptOnAnyChanges false and
				// no changes asks nothing; an interactive run with no changes asks whether to
				// reimport anyway.
				if (!changesExist && !p_Silent | p_PromptOnAnyChanges)
				{
					if (!Context.DisplayAppYesNoQuery(Utility.LocalizeMessage(Context, "ConfirmReimportIfNoChangesFound")))
					{
						throw new OperationCanceledException();
					}
				}

				// The review preference from settings applies only to interactive runs; silent
				// runs decide from the user's answer below.
				bool reviewModelChanges = !p_Silent && importSettings.ReviewModelChanges;

				if (p_Silent)
				{
					// Silent runs ask only when added or deleted tasks are active in the model, or
					// when any change exists and prompting was requested. Yes turns review on, No
					// off, and Cancel ends the reimport; any other result throws
					// IndexOutOfRangeException.
					if (newTasksExistInModel || deletedTasksExistInModel || (changesExist && p_PromptOnAnyChanges))
					{
						// ask user if needs to review 
						DialogResult response = Context.DisplayAppYesNoCancelQuery(Utility.LocalizeMessage(Context, "ConfirmReimportIfChangesFound"));

						switch (response)
						{
							case DialogResult.Yes:
								reviewModelChanges = true;
								break;
							case DialogResult.No:
								reviewModelChanges = false;
								break;
							case DialogResult.Cancel:
								throw new OperationCanceledException();
							default:
								throw new IndexOutOfRangeException("ConfirmReimportIfChangesFound");
						}
					}
				}

				// if user selected to review model changes
				if (reviewModelChanges)
				{
					stopwatcher.Stop();
					XLApplication.SetStatusBar(Context.ExcelApplication, Utility.LocalizeExcelStatus(Context, "ReviewingModelChanges"));
					if (!SRAImportChangesPreviewDialogController.Display(Context, schedule, newSchedule, changeInfo))
					{
						throw new OperationCanceledException();
					}

					stopwatcher.Start();
				}

				// Templates for new tasks are asked for in interactive runs, or in silent runs
				// where the user chose to review changes.
				if (newTasksExistInModel && (!p_Silent | reviewModelChanges))
				{
					// define task templates
					stopwatcher.Stop();
					if (!SRAModelDefinitionDialogController.Display(Context, SRAModelDefinitionDialogDisplayMode.NewTasks, settings.TaskTemplateSettings, settings.TaskTableSettings))
					{
						throw new OperationCanceledException();
					}

					stopwatcher.Start();
				}

				UpdateProgress(2, Utility.LocalizeMessage(Context, "Finalizing_Worksheets"));
				// The existing schedule takes in the changes; newSchedule is only the source of
				// new data.
				schedule.UpdateSchedule(newSchedule, changeInfo, (p_Count) => {
					if (m_ProgressWindow != null)
					{
						m_ProgressWindow.MaxStepCount = p_Count;
					}
				}, (p_Count) => {
					if (m_ProgressWindow != null)
					{
						m_ProgressWindow.CurrentStepCount = p_Count;
					}
				}, (p_Text) => {
					if (m_ProgressWindow != null)
					{
						m_ProgressWindow.ProgressStepText = Utility.LocalizeMessage(Context, p_Text);
					}
				}, () => m_ProgressWindow != null && m_ProgressWindow.Canceled);

				// check if cancel was selected
				if (m_ProgressWindow != null && m_ProgressWindow.Canceled)
				{
					throw new OperationCanceledException();
				}

				UpdateProgress(3, Utility.LocalizeMessage(Context, "Saving_Data"));

				// package up the temp file as ole data store it in the Workbook
				string oleName = $"ro_SRA_{uniqueKey}";
				// Overwrites the stored source file under the existing key, so a later rebuild
				// reads the reimported file.
				new ExcelInternalDataStorage().WriteFileIntoStorage(wb, importSettings.TempFileLocation, oleName, false);

				importSettings.SaveToWorkbook(wb);
				settings.SaveToWorkbook(wb, true, false, false);

				UpdateProgress(4, Utility.LocalizeMessage(Context, "Finished"));
				success = true;
			}
			catch (OperationCanceledException)
			{
				// Reloads both settings objects from the workbook, discarding edits made in the
				// reimport dialog before the cancel.
				importSettings.ReadFromWorkbook(wb);
				settings.ReadFromWorkbook(wb, false, false, false);
			}
			catch (Exception e)
			{
				string errorString = $"SRA - {System.Reflection.MethodBase.GetCurrentMethod().Name} failed due to error: {e.Message}";
				Context.DebugLog.WriteText(errorString, false);
				Context.DisplayAppException(e, "Unable to import schedule.");
			}
			finally
			{
				interfaceState?.Restore(Context.ExcelApplication, true);
				if (m_ProgressWindow != null)
				{
					m_ProgressWindow.Close();
					m_ProgressWindow = null;
				}
				GCUtil.CollectAndRunFinalizers();
				m_OperationState = OperationState.Standard;
				Context.DebugLog.WriteText($"SRA - {System.Reflection.MethodBase.GetCurrentMethod().Name} finished. Total run-time: {stopwatcher.Elapsed:dd\\.hh\\:mm\\:ss\\.fff}");
			}

			return success;
		}


		/// <summary>
		/// Removes the schedule from the active workbook but keeps ro_SRA_Main: template cells are
		/// unlocked and cleared, the internal sheet is cleared below its first used row, rows
		/// ungrouped, template columns reset, the schedule and stored file removed and the key name
		/// deleted. Returns false silently with no schedule, and shows an error and returns false
		/// on failure.
		/// </summary>
		public bool ClearSchedule()
		{
			Context.DebugLog.WriteText($"SRA - {System.Reflection.MethodBase.GetCurrentMethod().Name} entered.");
			InterfaceState interfaceState = null;
			Workbook wb = Context.ExcelApplication.ActiveWorkbook;

			bool success = false;
			string uniqueKey = null;
			bool protectionStateChanged = false;

			try
			{
				if (!IsSRAWorkbook(wb))
				{
					throw new PalDisplayableException(Utility.LocalizeMessage(Context, "NonSRAActiveWorkbook"));
				}

				SRASchedule schedule = GetSRASchedule(wb, true, System.Reflection.MethodBase.GetCurrentMethod().Name);
				if (schedule == null)
				{
					return false;
				}

				SRASettings settings = schedule.Settings;
				TaskTemplateSettings templateSettings = schedule.Settings.TaskTemplateSettings;
				TaskWorksheet taskTemplateWS = schedule.Settings.TaskTemplateWS;
				Worksheet templateWS = schedule.Settings.TaskTemplateWS.ws;
				Worksheet templateSerializationWS = schedule.Settings.TaskInternalWS.ws;
				Microsoft.Office.Interop.Excel.Range templateRange = schedule.TemplateRange;
				TaskColumn[] templateFields = schedule.TaskTemplateFields;
				uniqueKey = schedule.UniqueKey;

				// Turn off UI events
				interfaceState = XLApplication.SetInterfaceState(Context.ExcelApplication, "", true, true, true, true, true);
				bool protectedStatus;
				// protectionStateChanged is set only when ProtectedSheetManager reports it
				// unprotected the sheet, and finally restores protection only in that case.
				if (templateWS.IsProtectedFromChangesViaCode())
				{
					protectedStatus = Context.ProtectedSheetManager.UnprotectSheet(templateWS);
				}
				else
				{
					protectedStatus = false;
				}
				if (protectedStatus)
				{
					protectionStateChanged = true;
				}
				templateRange.Cells.Locked = false;
				templateRange.Clear();

				// clear secondary sheet
				Range secondRange = templateSerializationWS.UsedRange.Offset[1];
				// Offset[1] moves the used range one row down, so its first row is kept and
				// everything beneath is cleared.
				secondRange.Clear();

				XLWorksheet.UngroupRows(templateWS, templateRange);

				taskTemplateWS.UpdateTemplateColumns(Context, settings);
				// true keeps ro_SRA_Main; the in-memory schedule and the stored file are still
				// removed.
				CleanupSchedule(wb, uniqueKey, true);
				// Deleting this name makes IsSRAWorkbook return false for the workbook from now
				// on.
				Utility.GetSRASheetByName(wb, "ro_SRA_Main").DefinedNameDeleteIfExists("__SRA_UniqueKey");
				Utility.DeleteSRASheetByName(wb, "ro_SRA_Statistics", false);

				success = true;
			}
			catch (Exception e)
			{
				string errorString = $"SRA - {System.Reflection.MethodBase.GetCurrentMethod().Name} failed due to error: {e.Message}";
				Context.DebugLog.WriteText(errorString, false);
				Context.DisplayAppException(e, "Unable to clear schedule.");
			}
			finally
			{
				if (protectionStateChanged)
				{
					Context.ProtectedSheetManager.RestoreSheetProtection();
				}
				interfaceState?.Restore(Context.ExcelApplication, true);
				GCUtil.CollectAndRunFinalizers();
			}

			return success;
		}

		/// <summary>
		/// Fills the calculation block on ro_SRA_Main: each input's calculation key into
		/// __SRA_{InputName}, the input and output counts, each output's key into
		/// __SRA_{OutputName}, and a RiskCalculateScheduleResults formula into __SRA_CalcResults.
		/// WriteCalculationFunction creates these names, so PersistSerializationRecordsToWorkbook
		/// must have run first.
		/// </summary>
		private void PrepareCalculationFunctions(Workbook wb, SRASchedule sraSchedule)
		{
			Worksheet statisticsWS = Utility.GetSRASheetByName(wb, "ro_SRA_Main");

			// write schedule column input information
			foreach (ColumnAttribute att in sraSchedule.Settings.ScheduleColumnList.Inputs())
			{
				statisticsWS.DefinedNameGetRange($"__SRA_{att.InputName}").Value = att.CalculationKey;
			}

			statisticsWS.DefinedNameGetRange("__SRA_CalcInputCount").Value = sraSchedule.Settings.ScheduleColumnList.Inputs().Count();

			int count = 0;
			// One parameter text per input in input order, built by
			// Utility.GetCalculationFormulaParameter with the Excel locale's list separator.
			string[] calcInputs = new string[sraSchedule.Settings.ScheduleColumnList.Inputs().Count()];
			foreach (ColumnAttribute att in sraSchedule.Settings.ScheduleColumnList.Inputs())
			{
				calcInputs[count] = Utility.GetCalculationFormulaParameter(att.InputName, att.WorksheetName, att.NamedRange, Context.ExcelLocalization.ListSeparator);
				count++;
			}
			// write schedule output column count
			statisticsWS.DefinedNameGetRange("__SRA_CalcOutputCount").Value = sraSchedule.Settings.ScheduleColumnList.Outputs().Count();

			// write schedule column output information
			foreach (ColumnAttribute att in sraSchedule.Settings.ScheduleColumnList.Outputs())
			{
				statisticsWS.DefinedNameGetRange($"__SRA_{att.OutputName}").Value = att.CalculationKey;
			}

			// The parameters are joined with the locale's list separator and written as a
			// local-language formula. Example: with separator ";" and parameters p1 and p2 the
			// cell gets =RiskCalculateScheduleResults(p1;p2).
			Range calcResultRange = statisticsWS.DefinedNameGetRange("__SRA_CalcResults");
			// Assume passed Localized Formula => Don't Localize
			XLRange.SetFormulaXLocal(Context, calcResultRange, $"=RiskCalculateScheduleResults({string.Join(Context.ExcelLocalization.ListSeparator, calcInputs)})");
		}

		/// <summary>
		/// Creates the three model sheets in order: hidden ro_SRA_Model for internal task data,
		/// hidden ro_SRA_Statistics, and the visible Model template, advancing the three sub-steps
		/// of step 3 after each. Null arguments raise ArgumentException.
		/// </summary>
		private void CreateWorkSheets(Workbook p_Workbook, SRASchedule p_sraSchedule)
		{
			if (p_sraSchedule == null)
			{
				throw new ArgumentException("SRASchedule");
			}
			if (p_Workbook == null)
			{
				throw new ArgumentException("Workbook");
			}
			
			// The internal sheet is assigned before the template sheet; InsertTasks later
			// generates them in that same order.
			p_sraSchedule.Settings.TaskInternalWS = new TaskWorksheet(Context, ScheduleWorksheetType.TaskInternal, p_Workbook, "ro_SRA_Model", XlSheetVisibility.xlSheetHidden);
			UpdateStepProgress(3, 1, Utility.LocalizeMessage(Context, "Building_Tasks"));

			Worksheet statisticsWS = Utility.CreateSRASheetByName(Context, p_Workbook, "ro_SRA_Statistics", XlSheetVisibility.xlSheetHidden);
			p_sraSchedule.Settings.TaskStatisticsWS = statisticsWS;
			UpdateStepProgress(3, 2, Utility.LocalizeMessage(Context, "Building_Statistics"));

			p_sraSchedule.Settings.TaskTemplateWS = new TaskWorksheet(Context, ScheduleWorksheetType.TaskTemplate, p_Workbook, "Model", XlSheetVisibility.xlSheetVisible);
			UpdateStepProgress(3, 3, Utility.LocalizeMessage(Context, "Building_Template"));
		}

		/// <summary>
		/// Finalizes a new schedule object against the workbook, then tags a sheet named
		/// ro_SRA_{p_UniqueKeyForPersistence}, when one exists, with __SRA_Sheet. The second of two
		/// sub-steps is marked finished only when nothing was cancelled.
		/// </summary>
		private void NewScheduleObject_Finalize(SRAImportSettings p_SRAImportSettings, SRASchedule p_SRASchedule, Workbook p_Workbook, UpdateProgressCountDelegate p_MaxCountDelegate, UpdateProgressCountDelegate p_CurrentCountDelegate, UpdateProgressTextDelegate p_TextDelegate, GetProgressCancelledDelegate p_CancelDelegate, bool p_IsNewModel, string p_UniqueKeyForPersistence)
		{
			if (p_SRASchedule == null)
			{
				throw new ArgumentException("SRASchedule");
			}

			UpdateStepProgress(2, 1, Utility.LocalizeMessage(Context, "Finalizing"));
			// Finalize uses the schedule's own key, while p_UniqueKeyForPersistence only names the
			// storage sheet; in a reimport the two differ.
			p_SRASchedule.SRASchedule_Finalize(p_Workbook, p_SRASchedule.UniqueKey, p_MaxCountDelegate, p_CurrentCountDelegate, p_TextDelegate, p_CancelDelegate, p_IsNewModel);

			string oleSheetName = $"ro_SRA_{p_UniqueKeyForPersistence}";
			Worksheet dataWorkSheet = XLWorksheet.FromName(p_Workbook, oleSheetName);

			if (dataWorkSheet != null)
			{
				dataWorkSheet.DefinedNameSetStringValue("__SRA_Sheet", oleSheetName, false);
			}

			if (m_ProgressWindow == null || !m_ProgressWindow.Canceled)
			{
				UpdateStepProgress(2, 2, Utility.LocalizeMessage(Context, "Finished"));
			}

			// A cancel during finalize of a schedule held in memory (a new import) drops it from
			// memory and deletes its serialization sheet and stored file here, so callers only
			// need to stop. A reimport's new schedule is kept out of the list, so the model's stay.
			if (m_ProgressWindow != null && m_ProgressWindow.Canceled && m_SraSchedule.Contains(p_SRASchedule))
			{
				CleanupSchedule(p_Workbook, p_SRASchedule.UniqueKey);
			}
		}

		/// <summary>
		/// Creates a schedule from import and general settings and adds it to m_SraSchedule; both
		/// arguments must be non-null. The Risk.xlam setup macro runs whenever the list is empty at
		/// this point, so only the first schedule in memory triggers it.
		/// </summary>
		private SRASchedule
		NewScheduleObject(SRAImportSettings p_SRAImportSettings, SRASettings p_SRASettings)
		{
			if (p_SRAImportSettings == null)
			{
				throw new ArgumentException("SRAImportSettings");
			}

			if (p_SRASettings == null)
			{
				throw new ArgumentException("SRASettings");
			}

			if (m_SraSchedule == null)
			{
				m_SraSchedule = new List<SRASchedule>();
			}
			if (m_SraSchedule.Count == 0)
			{
				Context.ExcelApplication.Run("Risk.xlam!SetupSRACalculatorMacroName");
			}
			SRASchedule newSchedule = new SRASchedule(this, p_SRASettings, p_SRAImportSettings);
			string uniqueKey = newSchedule.UniqueKey; // force  generation
			m_SraSchedule.Add(newSchedule);
			return newSchedule;
		}

		/// <summary>
		/// Removes a schedule: from memory, then ro_SRA_Main unless p_SkipSerializationWS is set,
		/// then the stored file ro_SRA_{key}. A null or empty key does nothing. All steps share one
		/// try, so when RemoveSchedule throws because the key is not in memory, the sheet and
		/// stored file stay.
		/// </summary>
		private void CleanupSchedule(Workbook p_Workbook, string p_UniqueKey, bool p_SkipSerializationWS = false)
		{
			if (string.IsNullOrEmpty(p_UniqueKey))
			{
				return;
			}

			try
			{
				RemoveSchedule(p_UniqueKey);

				if (!p_SkipSerializationWS)
				{
					Worksheet serializationWS = Utility.GetSRASheetByName(p_Workbook, "ro_SRA_Main");
					if (serializationWS != null)
					{
						serializationWS.DeleteSilently();
					}
				}

				ExcelInternalDataStorage dataStore = new ExcelInternalDataStorage();
				dataStore.DeleteStorage(p_Workbook, $"ro_SRA_{p_UniqueKey}");
			}
			catch (Exception)
			{
				// Fail silently because this situation doesn't break workflow
			}
		}

		/// <summary>
		/// Generates the internal sheet first and the template sheet second, each reporting through
		/// the same progress delegates; null arguments raise ArgumentException.
		/// </summary>
		private void InsertTasks(Workbook p_Workbook, SRASchedule p_sraSchedule, UpdateProgressCountDelegate p_MaxCountDelegate, UpdateProgressCountDelegate p_CurrentCountDelegate, UpdateProgressTextDelegate p_TextDelegate, GetProgressCancelledDelegate p_CancelDelegate)
		{
			if (p_sraSchedule == null)
			{
				throw new ArgumentException("SRASchedule");
			}
			if (p_Workbook == null)
			{
				throw new ArgumentException("Workbook");
			}

			p_sraSchedule.Settings.TaskInternalWS.Generate(p_sraSchedule, p_MaxCountDelegate, p_CurrentCountDelegate, p_TextDelegate, p_CancelDelegate);
			p_sraSchedule.Settings.TaskTemplateWS.Generate(p_sraSchedule, p_MaxCountDelegate, p_CurrentCountDelegate, p_TextDelegate, p_CancelDelegate);
		}

		/// <summary>
		/// Throws ArgumentException for a null key or for a key with no schedule in memory;
		/// otherwise returns List.Remove's result.
		/// </summary>
		private bool RemoveSchedule(string p_UniqueKey)
		{
			if (p_UniqueKey == null)
			{
				throw new ArgumentException("UniqueKey");
			}

			SRASchedule schedule = m_SraSchedule.FirstOrDefault(schedule1 => schedule1.UniqueKey == p_UniqueKey);

			if (schedule == null)
			{
				throw new ArgumentException("Schedule");
			}
			return m_SraSchedule.Remove(schedule);
		}

		/// <summary>
		/// Closes the Gantt windows showing this workbook's schedule, then drops the schedule from
		/// memory when the conditions below hold. Returns true on every path.
		/// </summary>
		public bool HandleCloseWorkbook(Workbook p_Workbook)
		{
			// close any open windows assoc. with this schedule
			foreach (GanttChartWindowController c in WindowManager.FindAllWindowsOfType<GanttChartWindowController>())
			{
				// The key is read from the closing workbook for each window; a workbook without
				// ro_SRA_Main gives null, which matches no window key unless that key is null too.
				if (c.SRASchedule.UniqueKey == RetrieveUniqueKey(p_Workbook))
				{
					c.CloseWindow();
				}
			}

			Worksheet statisticsWS = Utility.GetSRASheetByName(p_Workbook, "ro_SRA_Main");

			if (statisticsWS == null)
			{
				return true;
			}
			// The schedule is only removed when its key exists and it was loaded into memory,
			// for example a workbook closed before any SRA action has nothing to remove.
			Range uniqueKeyRange = statisticsWS.DefinedNameGetRange("__SRA_UniqueKey");
			string uniqueKey = uniqueKeyRange?.Value2;
			if (uniqueKey != null && m_SraSchedule.Any(s => s.UniqueKey == uniqueKey))
			{
				RemoveSchedule(uniqueKey);
			}
			return true;
		}

		/// <summary>
		/// Entry point for the worksheet calculation: p_InputData is the input array and
		/// p_CallingLocation the workbook name. The input is returned unchanged when the list is
		/// null, the location is null, or the array has fewer than three elements; null is returned
		/// when no schedule is found. Otherwise the bypass decision below goes to SRACalculate as
		/// p_BypassRecalc.
		/// </summary>
		public object SRACalculate_FromExcel(in object p_InputData, object p_CallingLocation)
		{
			Utility.QuickScreenUpdate();

			if (m_SraSchedule == null || p_CallingLocation == null)
			{
				return p_InputData;
			}

			// Casting to Array throws InvalidCastException when Excel passes a single value rather
			// than an array.
			if (((Array) p_InputData).Length < 3)
			{
				return p_InputData;
			}

			Stopwatch stopwatcher = new Stopwatch();
			stopwatcher.Start();

			bool isActiveWorkbook = false;
			UserDisplayProgressData userDisplayProgressData =
				new UserDisplayProgressData(new LibContext(Context.HVars));
			Workbook workbook = XLWorkbook.FromName(Context.ExcelApplication, p_CallingLocation.ToString());

			// A missing schedule is rebuilt only under the RandomValues recalc behaviour;
			// otherwise a schedule not yet in memory gives null.
			SRASchedule schedule = GetSRASchedule(workbook, Context.SimulationSettings.StdRecalcBehavior == StandardRecalcBehavior.RandomValues, System.Reflection.MethodBase.GetCurrentMethod().Name);

			if (schedule != null)
			{
				// only recalculate if we need to
				if (Context.SimulationResults != null && Context.SimulationResults.IterationStepSelection != null)
				{
					// With an iteration step selected in the results, the full calculation runs.
					isActiveWorkbook = false;
				}
				else
				{
					if (this.OperationState == OperationState.SettingsUpdate)
					{
						isActiveWorkbook = true;
					}
					else if (this.OperationState == OperationState.ImportInProgress)
					{
						isActiveWorkbook = true;
					}
					else if (userDisplayProgressData.Status == UserDisplayProgressData.State.DoingIters)
					{
						// During iterations the counters move on each call: with NumIterations
						// 100, a call at iteration 100 makes it 101, which wraps to 1 and raises
						// CurrentSimulation from 1 to 2. PrepareForSimulationRun sets 0 and 1, so
						// the first call reads iteration 1.
						schedule.CurrentIteration++;
						if (schedule.CurrentIteration > Context.SimulationSettings.NumIterations)
						{
							schedule.CurrentIteration = 1;
							schedule.CurrentSimulation++;
						}
					}
					else if (this.OperationState == OperationState.GeneratingReport)
					{
						isActiveWorkbook = true;
					}
					else
					{
						// Outside simulations and the listed states, the calculation is bypassed
						// only under RandomValues; other behaviours run it.
						if (Context.SimulationSettings.StdRecalcBehavior == StandardRecalcBehavior.RandomValues)
						{
							isActiveWorkbook = true;

						}
					}
				}
			}

			if (schedule == null)
			{
				return null;
			}
			// The delegate lets CalculateProject call Utility.QuickScreenUpdate during long
			// calculations.
			Array result = SRACalculate(p_InputData, schedule, () => { Utility.QuickScreenUpdate(); }, isActiveWorkbook);

			return result;
		}

		/// <summary>
		/// Runs one calculation for a schedule. SRADataExchangeFormat unpacks p_InputData for the
		/// effective task and resource columns and reports through InvalidIteration whether the
		/// data is usable. With p_BypassRecalc it returns the data the exchange object already
		/// holds; otherwise CalculateProject produces the outputs. An invalid iteration is logged
		/// with its error text and ends in a generic exception.
		/// </summary>
		internal Array SRACalculate(in object p_InputData, in SRASchedule p_SRASchedule, QuickScreenUpdateDelegate p_QuickScreenUpdateDelegate, bool p_BypassRecalc)
		{
			p_SRASchedule.InvalidIteration = false;
			SRADataExchangeFormat iterationData = new SRADataExchangeFormat(p_SRASchedule.Schedule.Tasks.Count, 0,
				p_InputData, p_SRASchedule.EffectiveTaskInputColumns, p_SRASchedule.EffectiveTaskOutputColumns,
				p_SRASchedule.EffectiveResourceInputColumns, p_SRASchedule.EffectiveResourceOutputColumns,
				out p_SRASchedule.InvalidIteration, out string p_ErrorString, p_SRASchedule, p_BypassRecalc);

			// Per-iteration Gantt data is cleared before every calculation, bypassed or not.
			p_SRASchedule.CleanupGanttIterationData();
			// get the output data
			double[,] outputTaskData = null;
			double[,] outputResourceData = null;

			// The bypass returns before the InvalidIteration check, so invalid input data still
			// yields the exchange object's output arrays.
			if (p_BypassRecalc)
			{
				return iterationData.GetOutputCombinedData(iterationData.g_OutputTaskData, iterationData.g_OutputResourceData);
			}

			if (!p_SRASchedule.InvalidIteration)
			{
				// check if settings have changed -  always get the latest values
				if (!BypassSettingsCheck)
				{
					// Without the bypass, settings are reloaded so edits made in the workbook take
					// effect in this calculation.
					p_SRASchedule.Settings.ReadFromWorkbook(p_SRASchedule.Workbook, false, false, false);
				}
				p_SRASchedule.Schedule.CalculateProject(p_QuickScreenUpdateDelegate, p_SRASchedule.Settings.ScheduleColumnList.TaskInputs(), ref iterationData.g_InputTaskData,
					p_SRASchedule.Settings.ScheduleColumnList.ResourceInputs(), ref iterationData.g_InputResourceData, p_SRASchedule.Settings.ScheduleColumnList.TaskOutputs(),
					out outputTaskData, p_SRASchedule.Settings.ScheduleColumnList.ResourceOutputs(),
					out outputResourceData, out p_SRASchedule.InvalidIteration, out p_ErrorString);
			}

			if (!p_SRASchedule.InvalidIteration)
			{
				return iterationData.GetOutputCombinedData(outputTaskData, outputResourceData);
			}

			string errorString =
				$"SRA - {System.Reflection.MethodBase.GetCurrentMethod().Name} failed due to error. {p_ErrorString}";
			Context.DebugLog.WriteText(errorString, false);
			throw new Exception("Unable to perform schedule calculation");
		}

		/// <summary>
		/// Prepares every open SRA workbook for a simulation: clears Gantt simulation data, resets
		/// the counters so the first call reads iteration 1, and reloads settings. If critical path
		/// calculation is off while a visible CriticalProbability or CriticalIndex column needs it,
		/// the user is warned once for all workbooks, and Cancel throws OperationCanceledException
		/// before any state changes.
		/// </summary>
		public void PrepareForSimulationRun()
		{
			bool criticalIndexCalculating = false;

			foreach (Workbook p_Workbook in Context.ExcelApplication.Workbooks)
			{
				SRASchedule schedule = GetSRASchedule(p_Workbook, true, System.Reflection.MethodBase.GetCurrentMethod().Name);
				if (schedule != null)
				{
					schedule.CleanupGanttSimulationData();
					schedule.CurrentIteration = 0;
					schedule.CurrentSimulation = 1;
					schedule.Settings.ReadFromWorkbook(schedule.Workbook, false, false, false);

					// A schedule with CalculateCriticalPath on needs no warning, since the path is
					// already calculated.
					if (!schedule.Settings.CalculateCriticalPath)
					{
						// check to see if any of the Gantt columns contain a need for Critical Path information
						TaskTableSettings ganttTableSettings = schedule.Settings.TaskTableSettings;
						// ?? 0 makes missing table settings or columns count as no such column;
						// only visible matching columns count.
						if ((ganttTableSettings?.Columns?.Count(x => (x.ColumnName == ColumnNames.CriticalProbability) && x.Visible) ?? 0) <= 0)
						{
							TaskTableSettings statsTableSettings = schedule.Settings.TaskTableSettings;
							if ((statsTableSettings?.Columns?.Count(x => (x.ColumnName == ColumnNames.CriticalIndex) && x.Visible) ?? 0) <= 0)
							{
								// no Gantt or Stats columns which require Critical Path information  - just continue
								continue;
							}
						}
						criticalIndexCalculating = true;
					}
				}
			}

			// check if we are doing something extra for critical path
			// warn the user that the calculation is about to happen and confirm
			if (criticalIndexCalculating)
			{
				if (!Context.DisplayAppOKCancelQuery(Utility.LocalizeMessage(Context, "CriticalCalculationWarning")))
				{
					throw new OperationCanceledException();
				}
			}
			// SimulationInProgress and the bypass stay set until FinishSimulationRun, so
			// per-iteration calculations skip reloading settings.
			m_OperationState = OperationState.SimulationInProgress;
			BypassSettingsCheck = true;

			// update Gantt views
			foreach (GanttChartWindowController c in WindowManager.FindAllWindowsOfType<GanttChartWindowController>())
			{
				c.UpdateWindow();
			}
		}

		/// <summary>
		/// Clears simulation data from every open SRA schedule, then refreshes only the
		/// probabilistic Gantt windows, since standard windows show no simulation data.
		/// </summary>
		public void CleanupGanttSimulationData()
		{
			foreach (Workbook p_Workbook in Context.ExcelApplication.Workbooks)
			{
				SRASchedule schedule = GetSRASchedule(p_Workbook, true, System.Reflection.MethodBase.GetCurrentMethod().Name);
				schedule?.CleanupGanttSimulationData();
			}

			// update Gantt views
			foreach (GanttChartWindowController gCtrl in WindowManager.FindAllWindowsOfType<GanttChartWindowController>())
			{
				if (gCtrl.GanttChartMode == GanttChartMode.Probabilistic)
				{
					gCtrl.UpdateWindowAndRefreshData(false);
				}
			}
		}

		/// <summary>
		/// Two separate passes: every window's schedule is cleared before any window refreshes, so
		/// a schedule shown in two windows is not cleared after one of them has already reloaded.
		/// </summary>
		public void UpdateWindowsDuringSimulation()
		{
			// update Gantt views
			foreach (GanttChartWindowController gCtrl in WindowManager.FindAllWindowsOfType<GanttChartWindowController>())
			{
				gCtrl.SRASchedule.CleanupGanttSimulationData();
			}

			foreach (GanttChartWindowController gCtrl in WindowManager.FindAllWindowsOfType<GanttChartWindowController>())
			{
				gCtrl.UpdateWindowAndRefreshData(true);
			}
		}

		/// <summary>
		/// Undoes the state changes of PrepareForSimulationRun and refreshes every Gantt window
		/// with its statistics.
		/// </summary>
		public void FinishSimulationRun()
		{
			m_OperationState = OperationState.Standard;
			BypassSettingsCheck = false;

			// update stats and Gantt windows
			foreach (GanttChartWindowController c in WindowManager.FindAllWindowsOfType<GanttChartWindowController>())
			{
				c.UpdateWindowAndRefreshData(false, true);
			}
		}

		/// <summary>
		/// Adds model-usage ratios first, then simulation settings and counts, to the same
		/// telemetry dictionary.
		/// </summary>
		public void SimulationEndTelemetry(Dictionary<string, string> p_TelemetryCustomData)
		{
			RecordSRAModelFunctionalityUsage(p_TelemetryCustomData);
			RecordSRASimulation(p_TelemetryCustomData);
		}

		/// <summary>
		/// Standard windows are kept and updated; probabilistic windows close unless
		/// p_LeaveWindowsOpen is set.
		/// </summary>
		public void SimulationResultsCleared(bool p_LeaveWindowsOpen)
		{
			// update stats and Gantt windows
			foreach (GanttChartWindowController c in WindowManager.FindAllWindowsOfType<GanttChartWindowController>())
			{
				if (p_LeaveWindowsOpen || c.GanttChartMode == GanttChartMode.Standard)
				{
					c.UpdateWindow();
				}
				else
				{
					c.CloseWindow();
				}
			}
		}
		#endregion

		#region Serialization

		/// <summary>
		/// Rebuilds ro_SRA_Main from scratch: any existing sheet is deleted, a hidden one is
		/// created with 25-wide columns, then header, schedule record and calculation block are
		/// written in that order, each writer returning the cell where the next starts. Template
		/// and table settings are saved before the calculation block.
		/// </summary>
		private void PersistSerializationRecordsToWorkbook(Workbook p_Workbook, SRASchedule p_SRASchedule)
		{
			Worksheet serializationWS = Utility.GetSRASheetByName(p_Workbook, "ro_SRA_Main");
			if (serializationWS != null)
			{
				serializationWS.DeleteSilently();
			}

			serializationWS = Utility.CreateSRASheetByName(Context, p_Workbook, "ro_SRA_Main", XlSheetVisibility.xlSheetHidden);
			serializationWS.Columns.ColumnWidth = 25;

			Range currentCell = serializationWS.Range["A1"];
			currentCell = WriteSerializationHeader(currentCell);
			currentCell = WriteScheduleSerializationRecords(currentCell, p_SRASchedule.UniqueKey);

			p_SRASchedule.Settings.TaskTemplateSettings.SaveToWorkbook();
			p_SRASchedule.Settings.TaskTableSettings.SaveToWorkbook();

			WriteCalculationFunction(currentCell);
		}

		/// <summary>
		/// Writes two label/value row pairs with 16 field slots each and names the value cells:
		/// __SRA_CalcResults, __SRA_CalcInputCount and __SRA_CalcInput1 to 16, then
		/// __SRA_CalcOutputCount and __SRA_CalcOutput1 to 16. Column 1 holds the label, column 2
		/// the count and columns 3 to 18 the fields (16 + 2).
		/// </summary>
		private Range WriteCalculationFunction(Range p_CurrentCell)
		{
			const int fieldCount = 16;

			// calculation function header row
			XLRange.Cell(p_CurrentCell.EntireRow, 1, 1).Value = "Calculation Function";
			XLRange.Cell(p_CurrentCell.EntireRow, 1, 2).Value = "Input Count";
			for (int field = 1; field <= fieldCount; field++)
			{
				XLRange.Cell(p_CurrentCell.EntireRow, 1, field + 2).Value = $"Input Field {field}";
			}

			// calculation function value row
			p_CurrentCell = XLRange.Offset(p_CurrentCell, 1, 0);
			XLRange.Cell(p_CurrentCell.EntireRow, 1, 1).Value = "";
			// Value cells start empty; PrepareCalculationFunctions fills them through these names.
			XLRange.CreateDefinedName(XLRange.Cell(p_CurrentCell.EntireRow, 1, 1), "__SRA_CalcResults", true, true);
			XLRange.Cell(p_CurrentCell.EntireRow, 1, 2).Value = "";
			XLRange.CreateDefinedName(XLRange.Cell(p_CurrentCell.EntireRow, 1, 2), "__SRA_CalcInputCount", true, true);
			for (int field = 1; field <= fieldCount; field++)
			{
				XLRange.CreateDefinedName(XLRange.Cell(p_CurrentCell.EntireRow, 1, field + 2), $"__SRA_CalcInput{field}", true, true);
			}

			// Two single-row moves leave one empty row between the input block and the output
			// block.
			p_CurrentCell = XLRange.Offset(p_CurrentCell, 1, 0);
			p_CurrentCell = XLRange.Offset(p_CurrentCell, 1, 0);

			// output information header row
			XLRange.Cell(p_CurrentCell.EntireRow, 1, 1).Value = "Output Info";
			XLRange.Cell(p_CurrentCell.EntireRow, 1, 2).Value = "Output Count";
			for (int field = 1; field <= fieldCount; field++)
			{
				XLRange.Cell(p_CurrentCell.EntireRow, 1, field + 2).Value = $"Output Field {field}";
			}

			// output information value row
			p_CurrentCell = XLRange.Offset(p_CurrentCell, 1, 0);
			XLRange.Cell(p_CurrentCell.EntireRow, 1, 1).Value = "";
			XLRange.Cell(p_CurrentCell.EntireRow, 1, 2).Value = "";
			XLRange.CreateDefinedName(XLRange.Cell(p_CurrentCell.EntireRow, 1, 2), "__SRA_CalcOutputCount", true, true);
			for (int field = 1; field <= fieldCount; field++)
			{
				XLRange.CreateDefinedName(XLRange.Cell(p_CurrentCell.EntireRow, 1, field + 2), $"__SRA_CalcOutput{field}", true, true);
			}

			p_CurrentCell = XLRange.Offset(p_CurrentCell, 1, 0);
			return p_CurrentCell;
		}

		/// <summary>
		/// Puts "Schedule Record" in the first column of the current row and the key in the cell to
		/// its right, naming that cell __SRA_UniqueKey, the name IsSRAWorkbook and
		/// RetrieveUniqueKey look for.
		/// </summary>
		private Range WriteScheduleSerializationRecords(Range p_CurrentCell, string p_UniqueKey)
		{
			XLRange.Cell(p_CurrentCell.EntireRow, 1, 1).Value = "Schedule Record";
			p_CurrentCell = XLRange.Offset(p_CurrentCell, 0, 1);
			p_CurrentCell.Value = p_UniqueKey;
			XLRange.CreateDefinedName(p_CurrentCell, "__SRA_UniqueKey", true, true);

			// The cursor moves down 1 + 2 = 3 rows, leaving two empty rows before the calculation
			// block.
			p_CurrentCell = XLRange.Offset(p_CurrentCell, 1, 0);
			p_CurrentCell = XLRange.Offset(p_CurrentCell, 2, 0);
			return p_CurrentCell;
		}

		/// <summary>
		/// Names a three-row, two-column block __SRA_SRASerializationHeader holding the version
		/// string, the major version and the minor version beside their labels.
		/// ReadSerializationRecordsFromWorkbook later reads the major version from cell (2, 2) of
		/// this block.
		/// </summary>
		private Range WriteSerializationHeader(Range p_CurrentCell)
		{
			Range headerRange = XLRange.Resize(p_CurrentCell, 3, 2);
			XLRange.CreateDefinedName(headerRange, "__SRA_SRASerializationHeader", true, true);

			XLRange.Cell(headerRange, 1, 1).Value = "Written By Version";
			XLRange.Cell(headerRange, 1, 2).Value = Context.Version.get_VersionString(false);
			XLRange.Cell(headerRange, 2, 1).Value = "Serialization Major Version";
			XLRange.Cell(headerRange, 2, 2).Value = Context.Version.Major;
			XLRange.Cell(headerRange, 3, 1).Value = "Serialization Minor Version";
			XLRange.Cell(headerRange, 3, 2).Value = Context.Version.Minor;

			// Moves down the header's 3 rows plus 1, so one empty row follows the header.
			p_CurrentCell = XLRange.Offset(p_CurrentCell, headerRange.Rows.Count + 1, 0);
			return p_CurrentCell;
		}

		/// <summary>
		/// Rebuilds the workbook's schedule from ro_SRA_Main. Without that sheet it returns with no
		/// schedule; without the header name it throws. The stored major version must equal the
		/// running major version exactly, so newer and older both throw; the minor version is not
		/// compared. Errors are logged and rethrown for GetSRASchedule to catch.
		/// </summary>
		private void ReadSerializationRecordsFromWorkbook(RiskWorkbook p_RiskWB)
		{
			Context.DebugLog.WriteText($"SRA - {System.Reflection.MethodBase.GetCurrentMethod().Name} entered.", false);

			try
			{
				Worksheet serializationWS = Utility.GetSRASheetByName(p_RiskWB.Workbook, "ro_SRA_Main");
				if (serializationWS == null)
				{
					return;
				}

				Range headerRange = serializationWS.DefinedNameGetRange("__SRA_SRASerializationHeader");
				if (headerRange == null)
				{
					throw new Exception("UniqueKey");
				}

				int majorVersion = Convert.ToInt32(XLRange.Cell(headerRange, 2, 2).Value);
				if (majorVersion > Context.Version.Major)
				{
					throw new Exception("Message_SerializationInfoIsNewerThanThisVersion");
				}
				if (majorVersion < Context.Version.Major)
				{
					throw new Exception("Message_SerializationInfoIsOlderThanThisVersion");
				}

				// Without the key name the method ends with no schedule and no error.
				Range uniqueKeyRange = serializationWS.DefinedNameGetRange("__SRA_UniqueKey");
				if (uniqueKeyRange != null)
				{
					string uniqueKey = uniqueKeyRange.Value;
					ReconstituteSchedule(uniqueKey, p_RiskWB.Workbook);
				}
			}
			catch (Exception e)
			{
				string errorString = $"SRA - {System.Reflection.MethodBase.GetCurrentMethod().Name} failed due to error: {e.Message}";
				Context.DebugLog.WriteText(errorString, false);
				throw;
			}
			finally
			{
				Context.DebugLog.WriteText($"SRA - {System.Reflection.MethodBase.GetCurrentMethod().Name} finished.", false);
			}
		}

		public string ReconstituteScheduleFile(Workbook p_Workbook, string p_UniqueKey)
		{
			return Utility.ReconstituteScheduleFile(p_Workbook, p_UniqueKey);
		}

		/// <summary>
		/// Extracts the stored source file to a temporary file, creates the schedule from it unless
		/// one with this key is already in memory, and finalizes it against the workbook as an
		/// existing model (false). A progress window appears only when the schedule asks for one.
		/// finally closes that window and deletes the temporary file.
		/// </summary>
		private void ReconstituteSchedule(string p_UniqueKey, Workbook p_Workbook)
		{
			string scheduleFile = string.Empty;

			try
			{
				scheduleFile = ReconstituteScheduleFile(p_Workbook, p_UniqueKey);
				AsposeSchedule.GetScheduleType(scheduleFile);

				if (m_SraSchedule == null)
				{
					m_SraSchedule = new List<SRASchedule>();
				}
				// The Risk.xlam setup macro runs whenever the list is empty here, as in
				// NewScheduleObject.
				if (m_SraSchedule.Count == 0)
				{
					Context.ExcelApplication.Run("Risk.xlam!SetupSRACalculatorMacroName");
				}

				SRASchedule schedule = m_SraSchedule.FirstOrDefault(schedule1 => schedule1.UniqueKey == p_UniqueKey);
				if (schedule == null)
				{
					schedule = new SRASchedule(this, scheduleFile, p_UniqueKey, false, p_Workbook);
					m_SraSchedule.Add(schedule);
				}

				if (schedule.Schedule.ShouldDisplayProgressWindow())
				{
					m_ProgressWindow = ShowComplexProgressWindow(Utility.LocalizeMessage(Context, "Reading_Schedule"), Utility.LocalizeMessage(Context, "ImportSchedule_Reading"), p_Cancelable: true);
					UpdateProgress(1, 1, Utility.LocalizeMessage(Context, "Reading_Schedule"));
					UpdateStepProgress(1, 1, Utility.LocalizeMessage(Context, "Reading"));
				}

				schedule.SRASchedule_Finalize(p_Workbook, p_UniqueKey, (p_Count) =>
				{
					if (m_ProgressWindow != null)
					{
						m_ProgressWindow.MaxStepCount = p_Count;
					}
				}, (p_Count) =>
				{
					if (m_ProgressWindow != null)
					{
						m_ProgressWindow.CurrentStepCount = p_Count;
					}
				}, (p_Text) =>
				{
					if (m_ProgressWindow != null)
					{
						m_ProgressWindow.ProgressStepText = Utility.LocalizeMessage(Context, p_Text);
					}
				}, () => m_ProgressWindow != null && m_ProgressWindow.Canceled, false);

				// Caches the template's Duration range by its defined name, as ImportSchedule does
				// after inserting tasks.
				schedule.DurationRange = schedule.Settings.TaskTemplateWS.ws.DefinedNameGetRange($"__SRA_{ColumnNames.Duration}");
			}
			catch (Exception e)
			{
				string errorString = $"SRA - {System.Reflection.MethodBase.GetCurrentMethod().Name} failed due to error: {e.Message}";
				Context.DebugLog.WriteText(errorString, false);
				throw;
			}
			finally
			{
				if (m_ProgressWindow != null)
				{
					m_ProgressWindow.Close();
					m_ProgressWindow = null;
				}
				File.Delete(scheduleFile);
			}
		}

		/// <summary>
		/// Checks the active workbook first, then each known workbook, and returns true at the
		/// first SRA workbook found.
		/// </summary>
		public static bool SRAModelExists(RiskContext p_Context)
		{
			Workbook activeWorkbook = p_Context.ExcelApplication.ActiveWorkbook;
			if (activeWorkbook != null && IsSRAWorkbook(activeWorkbook))
			{
				return true;
			}

			foreach (RiskWorkbook riskWorkbook in p_Context.KnownWorkbooks)
			{
				if (IsSRAWorkbook(riskWorkbook.Workbook))
				{
					return true;
				}
			}

			return false;
		}

		/// <summary>
		/// Counts only known workbooks; an active workbook the context does not know about is not
		/// counted.
		/// </summary>
		public static int SRAWorkbooksCount(RiskContext p_Context)
		{
			int count = 0;
			foreach (RiskWorkbook riskWorkbook in p_Context.KnownWorkbooks)
			{
				if (IsSRAWorkbook(riskWorkbook.Workbook))
				{
					count++;
				}
			}

			return count;
		}

		#endregion

		#region Progress

		/// <summary>
		/// Creates a MultiStepProgressWindow, cancelable when asked, sets both texts and shows it
		/// modeless. With a parent form and no explicit position, the position is derived from the
		/// parent's window handle.
		/// </summary>
		internal virtual IMultiStepProgressWindow ShowComplexProgressWindow(string p_InitialProgressText, string p_InitialStepText, string p_WindowCaption = null, System.Windows.Forms.Form p_ParentForm = null, FormPosition p_Position = null, bool p_Cancelable = false)
		{
			MultiStepProgressWindow progressForm = new MultiStepProgressWindow(Context, p_Cancelable);
			IMultiStepProgressWindow progressWindow = progressForm;
			progressWindow.ProgressText = p_InitialProgressText;
			progressWindow.ProgressStepText = p_InitialStepText;

			if (p_WindowCaption != null)
			{
				progressWindow.WindowCaption = p_WindowCaption;
			}

			if (p_Position == null && p_ParentForm != null)
			{
				p_Position = new FormPosition(p_ParentForm.Handle, 1d);
			}

			Context.DisplayModelessWindow(progressForm, p_ParentForm, p_Position);
			return progressWindow;
		}

		/// <summary>
		/// Passes 0 as maximum, which the other overload reads as keep the current maximum.
		/// Example: after UpdateProgress(7, 1, ...), UpdateProgress(2, ...) shows step 2 of 7.
		/// </summary>
		private void UpdateProgress(int p_CurrentCount, string p_ProgressText)
		{
			UpdateProgress(0, p_CurrentCount, p_ProgressText);
		}

		/// <summary>
		/// Does nothing without a progress window; otherwise sets the counts and text, repaints the
		/// window and logs the text.
		/// </summary>
		private void UpdateProgress(int p_MaxCount, int p_CurrentCount, string p_ProgressText)
		{
			if (m_ProgressWindow == null)
			{
				return;
			}

			if (p_MaxCount != 0)
			{
				m_ProgressWindow.MaxCount = p_MaxCount;
			}
			m_ProgressWindow.CurrentCount = p_CurrentCount;
			m_ProgressWindow.ProgressText = p_ProgressText;
			m_ProgressWindow.Refresh();
			Context.DebugLog.WriteText("SRA - UpdateProgress: " + p_ProgressText, false);
		}

		private void UpdateStepProgress(int p_CurrentStepCount, string p_ProgressStepText)
		{
			UpdateStepProgress(0, p_CurrentStepCount, p_ProgressStepText);
		}

		/// <summary>
		/// Same rules as UpdateProgress, applied to the step bar: a maximum of 0 keeps the current
		/// step maximum.
		/// </summary>
		private void UpdateStepProgress(int p_MaxStepCount, int p_CurrentStepCount, string p_ProgressStepText)
		{
			if (m_ProgressWindow == null)
			{
				return;
			}

			if (p_MaxStepCount != 0)
			{
				m_ProgressWindow.MaxStepCount = p_MaxStepCount;
			}
			m_ProgressWindow.CurrentStepCount = p_CurrentStepCount;
			m_ProgressWindow.ProgressStepText = p_ProgressStepText;
			m_ProgressWindow.Refresh();
			Context.DebugLog.WriteText("SRA - UpdateStepProgress: " + p_ProgressStepText, false);
		}

		#endregion

		#region Registry

		/// <summary>
		/// Reads an item under RegistryKey, with "" passed as the default argument.
		/// </summary>
		private string ReadFromRegistry(string p_Item)
		{
			return RegistryUtil.ReadValue(RegistryKey, p_Item, "");
		}

		/// <summary>
		/// The current-user root key with the subkey "Recently Imported Projects" appended, where
		/// the last imported file location is kept.
		/// </summary>
		private string RegistryKey
		{
			get
			{
				return Context.get_RootRegistryKey(RegistryBranch.CurrentUser) + "\\Recently Imported Projects";
			}
		}

		#endregion

		#region Worksheet Checks

		/// <summary>
		/// Each of these checks throws on a null sheet and needs both an SRA parent workbook and a
		/// match from Utility.IsSRASheetByName on the named sheet.
		/// </summary>
		public bool CheckIfWorksheetIsSRAStatisticsWS(Worksheet p_Worksheet)
		{
			if (p_Worksheet == null)
			{
				throw (new ArgumentNullException("p_Worksheet"));
			}

			return IsSRAWorkbook(p_Worksheet.ParentWorkbook()) && Utility.IsSRASheetByName(p_Worksheet, "ro_SRA_Statistics");
		}

		public bool CheckIfWorksheetIsSRACalculationWS(Worksheet p_Worksheet)
		{
			if (p_Worksheet == null)
			{
				throw (new ArgumentNullException("p_Worksheet"));
			}

			return IsSRAWorkbook(p_Worksheet.ParentWorkbook()) && Utility.IsSRASheetByName(p_Worksheet, "ro_SRA_Model");
		}

		public bool CheckIfWorksheetIsSRASerializationWS(Worksheet p_Worksheet)
		{
			if (p_Worksheet == null)
			{
				throw (new ArgumentNullException("p_Worksheet"));
			}

			return IsSRAWorkbook(p_Worksheet.ParentWorkbook()) && Utility.IsSRASheetByName(p_Worksheet, "ro_SRA_Main");
		}

		public bool CheckIfWorksheetIsSRAModelWS(Worksheet p_Worksheet)
		{
			if (p_Worksheet == null)
			{
				throw (new ArgumentNullException("p_Worksheet"));
			}

			return IsSRAWorkbook(p_Worksheet.ParentWorkbook()) && Utility.IsSRASheetByName(p_Worksheet, "Model");
		}

		/// <summary>
		/// Same as the named checks but asks Utility.IsSRASheet, passing p_CheckIfInternalSheet
		/// through.
		/// </summary>
		public bool CheckIfWorksheetIsSRASheet(Worksheet p_Worksheet, bool p_CheckIfInternalSheet = false)
		{
			if (p_Worksheet == null)
			{
				throw (new ArgumentNullException("p_Worksheet"));
			}

			return IsSRAWorkbook(p_Worksheet.ParentWorkbook()) && Utility.IsSRASheet(p_Worksheet, p_CheckIfInternalSheet);
		}

		#endregion

		#region Model Dialogs

		/// <summary>
		/// Opens the model definition dialog in ModifyModel mode; on confirmation the template
		/// cells are updated from the changed settings and true is returned.
		/// </summary>
		public bool DisplayModelDefinitionDialog()
		{
			Workbook workbook = Context.ExcelApplication.ActiveWorkbook;

			if (workbook == null)
			{
				return false;
			}

			SRASchedule schedule = GetSRASchedule(workbook, true, System.Reflection.MethodBase.GetCurrentMethod().Name);

			if (schedule == null)
			{
				Context.DisplayAppMessage(Utility.LocalizeMessage(Context, "NoSRAModelInTheWorkbook"));
				return false;
			}

			try
			{
				if (SRAModelDefinitionDialogController.Display(Context, SRAModelDefinitionDialogDisplayMode.ModifyModel, schedule.Settings.TaskTemplateSettings, schedule.Settings.TaskTableSettings))
				{
					schedule.UpdateTemplateCells(false, null);
					return true;
				}

				return false;
			}
			catch (PalDisplayableException e)
			{
				Context.DisplayAppMessage(e.Message);
				return false;
			}
		}

		/// <summary>
		/// Opens the clear model dialog; on confirmation the template cells are updated with true
		/// as first argument and the template settings reloaded from the workbook.
		/// </summary>
		public bool DisplayClearModelDialog()
		{
			Workbook workbook = Context.ExcelApplication.ActiveWorkbook;

			if (workbook == null)
			{
				return false;
			}

			SRASchedule schedule = GetSRASchedule(workbook, true, System.Reflection.MethodBase.GetCurrentMethod().Name);

			if (schedule == null)
			{
				Context.DisplayAppMessage(Utility.LocalizeMessage(Context, "NoSRAModelInTheWorkbook"));
				return false;
			}

			try
			{
				SRASettings settings = schedule.Settings;
				if (SRAClearModelDialogController.Display(Context, settings.TaskTemplateSettings, settings.TaskTableSettings))
				{
					schedule.UpdateTemplateCells(true, null);
					settings.TaskTemplateSettings.ReadFromWorkbook();
					return true;
				}

				return false;
			}
			catch (PalDisplayableException e)
			{
				Context.DisplayAppMessage(e.Message);
				return false;
			}
		}

		#endregion

		#region Cell Update Handler

		public void UpdateTemplateCells(Microsoft.Office.Interop.Excel.Range p_Cell, UpdateColorCellsRange p_ColorCellsHandler = null)
		{
			// Cell edits are ignored while the flag is set, while any operation other than
			// Standard runs, for a null cell, or when the schedule list is null.
			if (PreventTemplateCellUpdates || m_OperationState != OperationState.Standard || p_Cell == null || m_SraSchedule == null)
			{
				return;
			}

			Workbook wb = p_Cell.Worksheet.ParentWorkbook();
			SRASchedule schedule = GetSRASchedule(wb, true, System.Reflection.MethodBase.GetCurrentMethod().Name);
			schedule?.UpdateTemplateCells(p_Cell, false, false, p_ColorCellsHandler);
		}

		/// <summary>
		/// For each SRA workbook, builds one union of the template ranges of the Milestone, Summary
		/// and Distribution custom columns and the duration, date and percent-complete columns.
		/// SwapIn locks the union and applies SetFormatByLockState with false; SwapOut passes it to
		/// the schedule's UpdateTemplateCells. Errors are logged per workbook so the rest are still
		/// processed.
		/// </summary>
		public void PrepareForFunctionSwap(FunctionSwapState p_SwapState)
		{
			foreach (Workbook p_Workbook in Context.ExcelApplication.Workbooks)
			{
				SRASchedule schedule = GetSRASchedule(p_Workbook, true, System.Reflection.MethodBase.GetCurrentMethod().Name);
				if (schedule != null)
				{
					bool protectedStatus = false;
					try
					{
						// continue inside the try still runs finally, where protectedStatus is
						// false, so nothing is restored.
						Worksheet templateWS = schedule.Settings?.TaskTemplateWS?.ws;
						if (templateWS == null)
						{
							continue;
						}

						if (templateWS.IsProtectedFromChangesViaCode())
						{
							protectedStatus = Context.ProtectedSheetManager.UnprotectSheet(templateWS);
						}

						Microsoft.Office.Interop.Excel.Range rs = null;
						foreach (TaskColumn taskCol in schedule.TaskTemplateFields)
						{
							Microsoft.Office.Interop.Excel.Range r = taskCol.GetXLRange(templateWS);
							if (r != null)
							{
								// Inside these switches, break keeps the column for the union and
								// continue skips straight to the next column of the foreach.
								if (taskCol is CustomTaskColumn custCol)
								{
									switch (custCol.CustomTaskColumnName)
									{
										case CustomTaskColumnNames.Milestone:
										case CustomTaskColumnNames.Summary:
										case CustomTaskColumnNames.Distribution:
											break;
										default:
											continue;
									}
								}
								else
								{
									switch (taskCol.ColumnName)
									{
										case ColumnNames.Duration:
										case ColumnNames.FinishDate:
										case ColumnNames.StartDate:
										case ColumnNames.DurationActualUnits:
										case ColumnNames.DurationTotalUnits:
										case ColumnNames.DurationRemainingUnits:
										case ColumnNames.PercentComplete:
										case ColumnNames.PercentCompleteDuration:
										case ColumnNames.PercentCompleteWork:
										case ColumnNames.PercentCompletePhysical:
										case ColumnNames.PercentCompleteDurationEarnedValueReporting:
											break;
										default:
											continue;
									}
								}

								// Interop's Application.Union takes thirty arguments, so the
								// unused ones are filled with Type.Missing; the first range found
								// starts the union.
								rs = rs == null ? r : Context.ExcelApplication.Union(rs, r, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
							}
						}

						// Any other swap state raises ArgumentOutOfRangeException, which the catch
						// below logs.
						switch (p_SwapState)
						{
							case FunctionSwapState.SwapIn:
								rs.Locked = true;
								Utility.SetFormatByLockState(rs, false);
								break;
							case FunctionSwapState.SwapOut:
								schedule.UpdateTemplateCells(rs, false, true);
								break;
							default:
								throw new ArgumentOutOfRangeException(nameof(p_SwapState));
						}
					}
					catch (Exception outerException)
					{
						// Logged only; protection for this workbook is still restored in finally.
						string errorString = $"SRA - {System.Reflection.MethodBase.GetCurrentMethod().Name} failed due to error: {outerException.Message}";
						Context.DebugLog.WriteText(errorString, false);
					}
					finally
					{
						// restore from outer finally block
						if (protectedStatus)
						{
							Context.ProtectedSheetManager.RestoreSheetProtection();
						}
					}
				}
			}
		}
		#endregion

		#region Validators

		/// <summary>
		/// Validator method for output functions
		/// </summary>
		/// <param name="p_Range"></param>
		/// <returns></returns>
		public bool ValidateOutputRange(Microsoft.Office.Interop.Excel.Range p_Range)
		{
			if (p_Range == null)
			{
				throw (new ArgumentNullException("p_Range"));
			}

			Worksheet templateWS = p_Range.Worksheet;
			Workbook wb = p_Range.Worksheet.ParentWorkbook();
			SRASchedule schedule = GetSRASchedule(wb, true, System.Reflection.MethodBase.GetCurrentMethod().Name);
			if (schedule == null)
			{
				return false;
			}

			// Each cell that falls in a template column's rows and overlaps that column is checked
			// against its task and column rules and counted. True is returned only when the count
			// equals the selection's cell count, so any cell outside the template columns gives
			// false; a cell breaking a rule throws a displayable exception instead.
			int total = p_Range.Cells.Count;
			int validCount = 0;

			foreach (TaskColumn fld in schedule.TaskTemplateFields)
			{
				Microsoft.Office.Interop.Excel.Range r = fld.GetXLRange(templateWS);
				if (r == null)
				{
					continue;
				}
				// Rows of this column's range, start and end inclusive; cells outside them are
				// skipped for this column.
				int startRow = r.Rows[1].Row;
				int endRow = startRow + r.Rows.Count - 1;

				foreach (Microsoft.Office.Interop.Excel.Range cell in p_Range.Cells)
				{
					int cellRow = cell.Row;

					if (cellRow < startRow || cellRow > endRow)
					{
						continue;
					}
					if (!XLRange.Overlap(r, cell))
					{
						continue;
					}

					// Row offset inside the column: a column starting at row 5 and a cell at row 8
					// give index 3 for Tasks.Item.
					int index = cellRow - startRow;
					ITask task = schedule.Schedule.Tasks.Item(index);
					if (!task.IsActive)
					{
						// cells related to Inactive tasks will not accept Functions
						throw (new PalDisplayableException(Utility.LocalizeMessage(Context, "NoFunctionAllowedInInactiveTasks")));
					}
					switch (fld.ColumnName)
					{
						// Summary durations accept outputs; every other duration cell throws, with
						// InputAlreadyFoundInCell when it holds a distribution and
						// OutputNotSupportedInCell otherwise.
						case ColumnNames.Duration:
							if (task.IsSummary)
							{
								break;
							}
							if (task.IsMilestone || task.HasNoDuration)
							{
								throw (new PalDisplayableException(Utility.LocalizeMessage(Context,
									"OutputNotSupportedInCell", cell.ToDialogDisplayString())));
							}

							// this a Duration cell - user cannot use an Output function here
							if (FunctionUtilities.CellContainsRiskDistribution(Context, cell))
							{
								throw (new PalDisplayableException(Utility.LocalizeMessage(Context, "InputAlreadyFoundInCell", cell.ToDialogDisplayString())));
							}
							throw (new PalDisplayableException(Utility.LocalizeMessage(Context, "OutputNotSupportedInCell", cell.ToDialogDisplayString())));
						// Information fields are cast to CustomTaskColumn; the Distribution one
						// refuses outputs and the others must pass CheckFormulaIsProtected.
						case ColumnNames.Information:
							if (((CustomTaskColumn)fld).CustomTaskColumnName == CustomTaskColumnNames.Distribution)
							{
								throw (new PalDisplayableException(Utility.LocalizeMessage(Context, "OutputNotSupportedInCell", cell.ToDialogDisplayString())));
							}
							XLRange.CheckFormulaIsProtected(Context, cell);
							break;

						// Count and flatten cells refuse outputs outright.
						case ColumnNames.OutputRangesCount:
						case ColumnNames.FlattenOutput:
							// it's a read-only cell
							throw (new PalDisplayableException(Utility.LocalizeMessage(Context, "OutputNotSupportedInCell", cell.ToDialogDisplayString())));
						case ColumnNames.LagReferenceProjectName:
						case ColumnNames.PercentComplete:
						case ColumnNames.StartDate:
						case ColumnNames.FinishDate:
						case ColumnNames.PercentCompleteDuration:
						case ColumnNames.PercentCompleteWork:
						case ColumnNames.PercentCompletePhysical:
						case ColumnNames.PercentCompleteDurationEarnedValueReporting:
							// nothing to do.
							break;
						case ColumnNames.DurationActualUnits:
						case ColumnNames.DurationRemainingUnits:
						case ColumnNames.DurationTotalUnits:
						case ColumnNames.RelationshipType:
						case ColumnNames.Lag:
						default:
							XLRange.CheckFormulaIsProtected(Context, cell);
							break;
					}
					// Reached only when the cell passed its column's rule.
					validCount++;
				}
			}

			return (total == validCount);
		}

		/// <summary>
		/// Validator method for input functions
		/// </summary>
		/// <param name="p_Range"></param>
		/// <param name="p_IsTimeSeries"></param>
		/// <returns></returns>
		public bool ValidateInputRange(Microsoft.Office.Interop.Excel.Range p_Range, bool p_IsTimeSeries = false)
		{
			if (p_Range == null)
			{
				throw (new ArgumentNullException("p_Selection"));
			}

			Worksheet templateWS = p_Range.Worksheet;
			Workbook wb = p_Range.Worksheet.ParentWorkbook();
			SRASchedule schedule = GetSRASchedule(wb, true, System.Reflection.MethodBase.GetCurrentMethod().Name);
			if (schedule == null)
			{
				return false;
			}

			// Input counterpart of ValidateOutputRange with the same traversal and counting; date,
			// percent-complete, lag reference project name and critical index cells refuse inputs.
			int total = p_Range.Cells.Count;
			int validCount = 0;
			foreach (TaskColumn fld in schedule.TaskTemplateFields)
			{
				Microsoft.Office.Interop.Excel.Range r = fld.GetXLRange(templateWS);
				if (r == null)
				{
					continue;
				}

				int startRow = r.Rows[1].Row;
				int endRow = startRow + r.Rows.Count - 1;

				foreach (Microsoft.Office.Interop.Excel.Range cell in p_Range.Cells)
				{
					int cellRow = cell.Row;

					if (cellRow < startRow || cellRow > endRow)
					{
						continue;
					}
					if (!XLRange.Overlap(r, cell))
					{
						continue;
					}

					int index = cellRow - startRow;
					ITask task = schedule.Schedule.Tasks.Item(index);
					if (!task.IsActive)
					{
						// cells related to Inactive tasks will not accept Functions
						throw (new PalDisplayableException(Utility.LocalizeMessage(Context, "NoFunctionAllowedInInactiveTasks")));
					}
					switch (fld.ColumnName)
					{
						case ColumnNames.PercentComplete:
						case ColumnNames.StartDate:
						case ColumnNames.FinishDate:
						case ColumnNames.PercentCompleteDuration:
						case ColumnNames.PercentCompleteWork:
						case ColumnNames.PercentCompletePhysical:
						case ColumnNames.PercentCompleteDurationEarnedValueReporting:
						case ColumnNames.LagReferenceProjectName:
						case ColumnNames.CriticalIndex:
							throw (new PalDisplayableException(Utility.LocalizeMessage(Context, "InputNotSupportedInCell", cell.ToDialogDisplayString())));
						// Durations take inputs only for tasks that are not summary, milestone or
						// without duration, and only when the cell holds no output.
						case ColumnNames.Duration:
							if (task.IsSummary || task.IsMilestone || task.HasNoDuration)
							{
								throw (new PalDisplayableException(Utility.LocalizeMessage(Context, "InputNotSupportedInCell", cell.ToDialogDisplayString())));
							}
							if (FunctionUtilities.CellContainsRiskOutput(Context, cell))
							{
								throw (new PalDisplayableException(Utility.LocalizeMessage(Context, "OutputAlreadyFoundInCell", cell.ToDialogDisplayString())));
							}
							// A protected formula without a distribution gives
							// SelectDistributionFirst; for time series the formula has to be
							// protected.
							if (!FunctionUtilities.CellContainsRiskDistribution(Context, cell) && cell.FormulaIsProtected())
							{
								throw (new PalDisplayableException(Utility.LocalizeMessage(Context, "SelectDistributionFirst")));
							}
							if (p_IsTimeSeries && !cell.FormulaIsProtected())
							{
								throw (new PalDisplayableException(Utility.LocalizeMessage(Context, "TSInputNotSupportedInSelectedRange")));
							}
							break;

						case ColumnNames.Information:
							if (((CustomTaskColumn)fld).CustomTaskColumnName == CustomTaskColumnNames.Distribution)
							{
								throw (new PalDisplayableException(Utility.LocalizeMessage(Context, "InputNotSupportedInCell", cell.ToDialogDisplayString())));
							}
							XLRange.CheckFormulaIsProtected(Context, cell);
							break;
						default:
							// not an input column - must be protected
							XLRange.CheckFormulaIsProtected(Context, cell);
							break;
					}

					validCount++;
				}
			}

			return (total == validCount);
		}
		#endregion

		/// <summary>
		/// Same traversal as the validators without any rules: counts cells that lie in a template
		/// column's rows and overlap it.
		/// </summary>
		public bool CheckIfRangeIsInSRAModel(Microsoft.Office.Interop.Excel.Range p_Range, bool p_TrueIfAny = false)
		{
			if (p_Range == null)
			{
				throw (new ArgumentNullException("p_Selection"));
			}

			Worksheet templateWS = p_Range.Worksheet;
			Workbook wb = p_Range.Worksheet.ParentWorkbook();
			SRASchedule schedule = GetSRASchedule(wb, true, System.Reflection.MethodBase.GetCurrentMethod().Name);
			if (schedule == null)
			{
				return false;
			}

			int total = p_Range.Cells.Count;
			int validCount = 0;
			foreach (TaskColumn fld in schedule.TaskTemplateFields)
			{
				Microsoft.Office.Interop.Excel.Range r = fld.GetXLRange(templateWS);
				if (r == null)
				{
					continue;
				}

				int startRow = r.Rows[1].Row;
				int endRow = startRow + r.Rows.Count - 1;

				foreach (Microsoft.Office.Interop.Excel.Range cell in p_Range.Cells)
				{
					int cellRow = cell.Row;

					if (cellRow < startRow || cellRow > endRow)
					{
						continue;
					}
					if (!XLRange.Overlap(r, cell))
					{
						continue;
					}

					validCount++;
				}
			}
			// By default every cell must be in the model; with p_TrueIfAny one matching cell is
			// enough.
			if (!p_TrueIfAny)
			{
				return (total == validCount);
			}

			return (validCount > 0);
		}

		/// <summary>
		/// Unprotect all SRA and Risk Sheets - will reprotect
		/// </summary>
		/// <returns></returns>
		public bool UnprotectAllSRAModelWS()
		{
			// True when ProtectedSheetManager unprotected at least one SRA template sheet across
			// the open workbooks; sheets without protection are skipped.
			bool needsReprotection = false;
			foreach (Workbook p_Workbook in Context.ExcelApplication.Workbooks)
			{
				SRASchedule schedule = GetSRASchedule(p_Workbook, true, System.Reflection.MethodBase.GetCurrentMethod().Name);
				if (schedule != null)
				{
					Worksheet templateWS = schedule.Settings?.TaskTemplateWS?.ws;
					if (templateWS != null && templateWS.IsProtectedFromChangesViaCode() && Context.ProtectedSheetManager.UnprotectSheet(templateWS))
					{
						needsReprotection = true;
					}
				}
			}

			return needsReprotection;
		}

		/// <summary>
		/// Copies the chosen task cells of an SRA workbook with CopySettings built with true. Range
		/// and settings are kept only when Excel's Copy succeeds. Displayable exceptions propagate;
		/// other errors are logged and swallowed.
		/// </summary>
		public void CopyModelTasks(Microsoft.Office.Interop.Excel.Range p_Range)
		{

			if (p_Range == null)
			{
				throw (new ArgumentNullException("p_Cell"));
			}

			Workbook wb = p_Range.Worksheet.ParentWorkbook();
			SRASchedule schedule = GetSRASchedule(wb, true, System.Reflection.MethodBase.GetCurrentMethod().Name);
			if (schedule == null)
			{
				return;
			}

			// collect information about task cells
			try
			{
				// GetSelectedRange returns null when nothing suitable is selected, and the copy is
				// then skipped.
				CopySettings copySettings = new CopySettings(this, true);

				Microsoft.Office.Interop.Excel.Range selRange = Utility.GetSelectedRange(copySettings, schedule, p_Range);
				if (selRange == null)
				{
					return;
				}

				// copy into clipboard
				if (selRange.Copy())
				{
					m_CopiedRange = selRange;
					m_CopySettings = copySettings;
				}
			}
			catch (Exception e)
			{
				string errorString = $"SRA - {System.Reflection.MethodBase.GetCurrentMethod().Name} failed due to error: {e.Message}";
				Context.DebugLog.WriteText(errorString);
				if (e is PalDisplayableException)
				{
					throw;
				}
			}
		}

		/// <summary>
		/// Lets the user pick columns in the copy special dialog before copying; without a schedule
		/// it shows a message, and displayable errors are shown instead of propagating.
		/// </summary>
		public void CopySpecial(Microsoft.Office.Interop.Excel.Range p_Range)
		{
			if (p_Range == null)
			{
				throw (new ArgumentNullException("p_Cell"));
			}

			Workbook wb = p_Range.Worksheet.ParentWorkbook();
			SRASchedule schedule = GetSRASchedule(wb, true, System.Reflection.MethodBase.GetCurrentMethod().Name);
			if (schedule == null)
			{
				Context.DisplayAppMessage(Utility.LocalizeMessage(Context, "NoSRAModelInTheWorkbook"));
				return;
			}
			try
			{
				CopySettings copySettings = new CopySettings(this, false);
				if (SRACopySpecialDialogController.Display(Context, copySettings))
				{
					Microsoft.Office.Interop.Excel.Range selRange = Utility.GetSelectedRange(copySettings, schedule, p_Range);
					if (selRange == null)
					{
						return;
					}

					// copy into clipboard
					if (selRange.Copy())
					{
						m_CopiedRange = selRange;
						m_CopySettings = copySettings;
					}
				}
			}
			catch (PalDisplayableException e)
			{
				Context.DisplayAppMessage(e.Message);
			}
		}

		/// <summary>
		/// Pastes the last copied task cells column by column. The source schedule comes from the
		/// copied range's workbook, the destination from the target (the same object when both are
		/// on one sheet). Each selected column present in both is pasted as formulas into each area
		/// of the target, and cells whose task differs from the source in summary status are reset.
		/// Displayable exceptions propagate; others are logged.
		/// </summary>
		public void PasteModelTasks(Microsoft.Office.Interop.Excel.Range p_Range, UpdateColorCellsRange p_ColorCellsHandler = null)
		{
			if (p_Range == null)
			{
				throw (new ArgumentNullException("p_Cell"));
			}

			if (m_CopiedRange == null || m_CopySettings == null)
			{
				return;
			}

			InterfaceState interfaceState = null;
			bool protectedStatus = false;
			try
			{
				// null out return range
				Microsoft.Office.Interop.Excel.Range returnRange = null;

				#region setup basic variable
				Worksheet worksheetSrc = m_CopiedRange.Worksheet;
				Worksheet worksheetDst = p_Range.Worksheet;

				// is this a copy paste into the same sheet
				bool sameSheets = worksheetSrc.Equivalent(worksheetDst);

				CopySettings copySettings = m_CopySettings;
				// The workbook is reached through the sheet's Parent, passed to GetSRASchedule as
				// a Workbook.
				SRASchedule schedule = GetSRASchedule(worksheetSrc.Parent, true, System.Reflection.MethodBase.GetCurrentMethod().Name);
				if (schedule == null)
				{
					return;
				}
				// Pasting inside one sheet reuses the source schedule, so source and destination
				// columns and ranges are the same objects below.
				SRASchedule destinationSchedule = sameSheets ? schedule : GetSRASchedule(worksheetDst.Parent, true, System.Reflection.MethodBase.GetCurrentMethod().Name);
				if (destinationSchedule == null)
				{
					return;
				}
				// Target cells are selected with the copy's column settings against the
				// destination schedule; null ends the paste.
				Microsoft.Office.Interop.Excel.Range selRange = Utility.GetSelectedRange(copySettings, destinationSchedule, p_Range);
				if (selRange == null)
				{
					return;
				}
				#endregion

				// Excel events and screen updates are held off while pasting. Protection is lifted
				// only when the destination sheet is protected, and protectedStatus is true only
				// if ProtectedSheetManager actually unprotected it.
				interfaceState = XLApplication.SetInterfaceState(Context.ExcelApplication, Utility.LocalizeExcelStatus(Context, "PastingTasks"), true, true, true, true, true);

				// temporarily unprotect Excel template Worksheet //
				protectedStatus = worksheetDst.IsProtectedFromChangesViaCode() && Context.ProtectedSheetManager.UnprotectSheet(worksheetDst);
				// END -  temporarily unprotect Excel template Worksheet //

				// cycle through columns
				foreach (TaskColumn taskColSrc in schedule.TaskTemplateFields)
				{
					// Columns left out by the copy settings are skipped.
					if (!copySettings.getColumnSelected(taskColSrc))
					{
						continue;
					}

					Microsoft.Office.Interop.Excel.Range srcRange = taskColSrc.GetXLRange(worksheetSrc);
					if (srcRange == null)
					{
						continue;
					}
					// Limits the copy to the copied cells in this column; no overlap gives null
					// and the column is skipped.
					Microsoft.Office.Interop.Excel.Range iRange = Context.ExcelApplication.Intersect(srcRange, m_CopiedRange, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
					if (iRange == null)
					{
						continue;
					}

					//	the type of task column is identical on the destination schedule OR we are pasting special
					TaskColumn taskColDst = sameSheets ? taskColSrc : destinationSchedule.TaskTemplateFields.SingleOrDefault(x => x.Name() == taskColSrc.Name());
					// On another sheet the destination column is the one whose Name() matches the
					// source column's; with no match the column is skipped.
					if (taskColDst == null)
					{
						continue;
					}

					Microsoft.Office.Interop.Excel.Range dstRange = sameSheets ? srcRange : taskColDst.GetXLRange(worksheetDst);
					if (dstRange == null)
					{
						continue;
					}
					// Captures the destination column's formulas before any paste, so mismatched
					// cells can be given back their earlier formula. Excel returns a 1-based
					// two-dimensional array, hence GetValue(indexDestination + 1, 1) below.
					System.Array sourceFormulas = (System.Array) XLRange.GetFormulaXObjectLocal(Context, dstRange);

					// this block copies the tasks
					int sourceStartRow = srcRange.Rows[1].Row;
					int destinationStartRow = dstRange.Rows[1].Row;
					// A multi-area target selection is pasted one area at a time, each clipped to
					// the destination column.
					foreach (Microsoft.Office.Interop.Excel.Range ar in selRange.Areas)
					{
						Microsoft.Office.Interop.Excel.Range arv = Context.ExcelApplication.Intersect(ar, dstRange, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
						if (arv == null)
						{
							continue;
						}

						// any sumprise sizing issues - fix them
						int sourceRows = iRange.Rows.Count;
						int destinationRows = arv.Rows.Count;
						// Size rule: a target shorter than the copy, or longer but not a whole
						// multiple, is resized to the copy's rows. Example with 3 copied rows: 7
						// target rows (7 % 3 = 1) become 3, 6 stay 6 and take the copy twice, and
						// 2 grow to 3.
						if((destinationRows < sourceRows) || ((destinationRows > sourceRows) && ((destinationRows % sourceRows) != 0)))
						{
							arv = arv.get_Resize(sourceRows, Type.Missing);
							destinationRows = arv.Rows.Count;
						}

						// A failed copy or paste skips this area without adding it to the returned
						// range.
						if (!iRange.Copy() || !arv.PasteSpecial(XlPasteType.xlPasteFormulas))
						{
							continue;
						}

						if (returnRange == null)
						{
							returnRange = arv;
						}
						else
						{
							returnRange = Context.ExcelApplication.Union(returnRange, arv, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
						}

						// this block replaces complement resource cell values that are not 
						// parts of the task on destination
						// the MPP that spawned the Complement Resource cannot be found
						// place 0 in value, instead
						// this is something the user will fix later (but it will not break functionality)
						for (int i = 0; i < destinationRows; i++)
						{
							// i % sourceRows maps each target row to its copied row: with 3 copied
							// and 6 target rows, target rows 4 to 6 read copied rows 1 to 3.
							Microsoft.Office.Interop.Excel.Range rangeSrc = (Microsoft.Office.Interop.Excel.Range) iRange.Cells[(i % sourceRows) + 1];
							Microsoft.Office.Interop.Excel.Range rangeDst = (Microsoft.Office.Interop.Excel.Range) arv.Cells[i + 1];

							int rowSrc = rangeSrc.Row;
							int rowDst = rangeDst.Row;

							// Task indexes are offsets from the first rows of the source and
							// destination columns, as in the validators.
							int indexSource = rowSrc - sourceStartRow;
							int indexDestination = rowDst - destinationStartRow;

							ITask taskSrc = schedule.Schedule.Tasks.Item(indexSource);
							ITask taskDst = destinationSchedule.Schedule.Tasks.Item(indexDestination);

							// a special case
							if (taskColDst.ColumnName == ColumnNames.Duration)
							{
								// Only a summary mismatch needs repair; matching task kinds keep
								// the pasted formula.
								if (taskSrc.IsSummary != taskDst.IsSummary)
								{
									// task type (Summary/SubTask) mismatch
									// also true if paste target is a Milestone task
									string desiredFormula = "=Simulated" + taskColSrc.ReferenceName;

									// A summary source into a non-summary target writes
									// "=Simulated" plus the column's ReferenceName and empties the
									// cell to its right. A non-summary source into a summary
									// target gets its earlier formula back unless it already holds
									// that summary formula.
									if (taskSrc.IsSummary)
									{
										XLRange.SetFormulaXLocal(Context, rangeDst, desiredFormula);
										rangeDst.get_Offset(0, 1).Value2 = null;
									}
									else
									{
										// check if the cell matches
										if (!XLRange.GetFormulaXLocal(Context, rangeDst, true).Equals(desiredFormula))
										{
											string tempValue = sourceFormulas.GetValue(indexDestination + 1, 1)?.ToString();
											// currently pasted content is invalid
											XLRange.SetFormulaXLocal(Context, rangeDst, tempValue);
										}
									}
								}
							}
							else
							{
								// if this is the StartDate, FinishDate, PercentComplete, Milestone, Complement Resource, Information, Schedule Type
								// note - either end task is a summary or destination task is a summary but not both (or neither)
								if (taskSrc.IsSummary != taskDst.IsSummary)
								{
									// summary mismatch
									string tempValue = sourceFormulas.GetValue(indexDestination + 1, 1)?.ToString();
									// currently pasted content is invalid
									XLRange.SetFormulaXLocal(Context, rangeDst, tempValue);
								}
							}
						}
					}
				}

				// Pasted ranges are selected, handed to the destination's UpdateTemplateCells and
				// then to the optional color handler.
				XLRange.SetAsSelection(returnRange, false);
				destinationSchedule.UpdateTemplateCells(returnRange, false, true);

				p_ColorCellsHandler?.Invoke(returnRange);
			}
			catch (Exception e)
			{
				string errorString = $"SRA - {System.Reflection.MethodBase.GetCurrentMethod().Name} failed due to error: {e.Message}";
				Context.DebugLog.WriteText(errorString, false);
				if (e is PalDisplayableException)
				{
					throw;
				}
			}
			finally
			{
				// restore from outer finally block
				if (protectedStatus)
				{
					Context.ProtectedSheetManager.RestoreSheetProtection();
				}

				interfaceState?.Restore(Context.ExcelApplication, true);

				// clear saved user copy
				m_CopiedRange.Copy();
			}
		}

		/// <summary>
		/// For each open SRA workbook: Utility.CleanupSRAModel, deletion of the internal and
		/// statistics sheets, then CleanupSchedule, which removes the schedule, ro_SRA_Main and the
		/// stored file.
		/// </summary>
		public void CleanupSRAFunctionality()
		{
			foreach (Workbook p_Workbook in Context.ExcelApplication.Workbooks)
			{
				SRASchedule schedule = GetSRASchedule(p_Workbook, true, System.Reflection.MethodBase.GetCurrentMethod().Name);
				if (schedule != null)
				{
					Utility.CleanupSRAModel(schedule);
					Utility.DeleteSRASheetByName(p_Workbook, "ro_SRA_Model", false);
					Utility.DeleteSRASheetByName(p_Workbook, "ro_SRA_Statistics", false);
					// The key argument is read before CleanupSchedule runs and deletes
					// ro_SRA_Main, so the key is still available.
					CleanupSchedule(p_Workbook, RetrieveUniqueKey(p_Workbook));
				}
			}
		}

		public Microsoft.Office.Interop.Excel.Range GetRangeByColumnName(Worksheet p_Worksheet, string p_ColumnName)
		{
			// First check for a known column
			if (Enum.TryParse(p_ColumnName, out ColumnNames columnName1))
			{
				// Built-in column names are tried before custom ones. Enum.TryParse also accepts
				// numeric strings, so "3" parses to ColumnNames value 3 whether or not a member
				// has that value.
				return Utility.GetRangeByColumnName(p_Worksheet, columnName1);
			}

			// Check for custom task columns
			if (Enum.TryParse(p_ColumnName, out CustomTaskColumnNames columnName2))
			{
				return Utility.GetRangeByColumnName(p_Worksheet, columnName2);
			}

			return null;
		}

		/// <summary>
		/// Adds four usage ratios over all in-memory schedules; nothing is added when telemetry is
		/// refused or no schedule is loaded. Errors are logged and swallowed.
		/// </summary>
		private void RecordSRAModelFunctionalityUsage(Dictionary<string, string> p_TelemetryCustomData)
		{
			try
			{
				if (Context.Telemetry.Permission == PrisalinTelemetryPermission.Refused)
				{
					return;
				}

				if (m_SraSchedule.Count == 0)
				{
					return;
				}

				int summaryTasksCount = 0;
				int subTasksCount = 0;
				int milestoneTasksCount = 0;
				int totalTasksCount = CountTasksInSRAModels(ref summaryTasksCount, ref subTasksCount, ref milestoneTasksCount);
				int numTasksWithAddedCost = CountTasksWithAddedCostInSRAModels();
				int numTasksWithDelayedStart = CountTasksWithDelayedStartInSRAModels();
				int numTasksWithManualDistribution = CountTasksWithDistributionTypeInSRAModels(TaskTemplateDistributionType.Manual);
				int numTasksWithTruncatedDurations = CountTasksWithTruncatedDurationsInSRAModels();
				// Added cost and delayed start are divided by subtasks plus milestones, manual
				// distribution and truncation by subtasks. Example: 40 subtasks, 10 milestones and
				// 5 tasks with added cost give 5 / 50 = 0.1. The numerator is cast to double, so a
				// zero denominator gives NaN or infinity rather than an exception.
				double afAddCost = (double) numTasksWithAddedCost / (subTasksCount + milestoneTasksCount);
				double afDelayStart = (double) numTasksWithDelayedStart / (subTasksCount + milestoneTasksCount);
				double afManualDistribution = (double) numTasksWithManualDistribution / subTasksCount;
				double afTruncation = (double) numTasksWithTruncatedDurations / subTasksCount;

				// ToString uses the current culture. Dictionary.Add throws when a key is already
				// present; the catch logs it and the remaining keys are not added.
				p_TelemetryCustomData.Add("sra_risk_usage_AddCost", afAddCost.ToString());
				p_TelemetryCustomData.Add("sra_risk_usage_DelayStart", afDelayStart.ToString());
				p_TelemetryCustomData.Add("sra_risk_usage_ManualDistribution", afManualDistribution.ToString());
				p_TelemetryCustomData.Add("sra_risk_usage_Truncation", afTruncation.ToString());
			}
			catch (Exception e)
			{
				string errorString = $"SRA - {System.Reflection.MethodBase.GetCurrentMethod().Name} failed due to error: {e.Message}";
				Context.DebugLog.WriteText(errorString);
			}
		}

		private int CountTasksInSRAModels(ref int p_SummaryTasks, ref int p_SubTasks, ref int p_MilestoneTasks)
		{
			// The chained assignment sets the total and all three ref counters to 0 before the
			// per-schedule counts are added to them.
			int count = p_SummaryTasks = p_SubTasks = p_MilestoneTasks = 0;
			foreach (SRASchedule schedule in m_SraSchedule)
			{
				count += Utility.CountTasksInSRAModel(schedule, ref p_SummaryTasks, ref p_SubTasks, ref p_MilestoneTasks);
			}

			return count;
		}

		private int CountTasksWithDistributionTypeInSRAModels(TaskTemplateDistributionType p_DistributionType)
		{
			int count = 0;
			foreach (SRASchedule schedule in m_SraSchedule)
			{
				count += Utility.CountTasksWithDistributionTypeInSRAModel(schedule, p_DistributionType);
			}

			return count;
		}

		private int CountTasksWithTruncatedDurationsInSRAModels()
		{
			int count = 0;
			foreach (SRASchedule schedule in m_SraSchedule)
			{
				count += Utility.CountTasksWithTruncatedDurationsInSRAModel(schedule);
			}

			return count;
		}

		private int CountTasksWithDelayedStartInSRAModels()
		{
			int count = 0;
			foreach (SRASchedule schedule in m_SraSchedule)
			{
				count += Utility.CountTasksWithDelayedStartInSRAModel(schedule);
			}

			return count;
		}

		private int CountTasksWithAddedCostInSRAModels()
		{
			int count = 0;
			foreach (SRASchedule schedule in m_SraSchedule)
			{
				count += Utility.CountTasksWithAddedCostInSRAModel(schedule);
			}

			return count;
		}

		/// <summary>
		/// Records import events unless telemetry is refused: a nominal event for Primavera P6 or
		/// Microsoft Project files, none for other types, then counts of audit issues, resources,
		/// each relationship type and in-progress tasks against the task count.
		/// </summary>
		private void RecordImportTelemetry(ScheduleStatistics stats)
		{
			try
			{
				if (Context.Telemetry.Permission == PrisalinTelemetryPermission.Refused)
				{
					return;
				}
				// Nominal events
				if (stats.ScheduleType == ScheduleType.PrimaveraP6)
				{
					Context.Telemetry.RecordEvent_SRA_Import_Primavera(stats.FileExtension);
				}
				else if (stats.ScheduleType == ScheduleType.MicrosoftProject)
				{
					Context.Telemetry.RecordEvent_SRA_Import_MS_Project(stats.FileExtension);
				}
				Context.Telemetry.RecordEvent_SRA_Schedule_Audit_tasks_have_Issues(stats.TaskCount, stats.ScheduleAuditIssueCount);
				Context.Telemetry.RecordEvent_SRA_Import_Number_of_Resources(stats.ResourceCount);
				Context.Telemetry.RecordEvent_SRA_Simulation_Default_Finish_to_Start_Relationship(stats.TaskCount, stats.FinishToStartCount);
				Context.Telemetry.RecordEvent_SRA_Relationship_Start_to_Start_Relationships(stats.TaskCount, stats.StartToStartCount);
				Context.Telemetry.RecordEvent_SRA_Relationship_Finish_to_Finish_Relationships(stats.TaskCount, stats.FinishToFinishCount);
				Context.Telemetry.RecordEvent_SRA_Relationship_Start_to_Finish_Relationships(stats.TaskCount, stats.StartToFinishCount);
				Context.Telemetry.RecordEvent_SRA_Simulation_Non_Flat_WorkCountour_in_Progress_Tasks(stats.TaskCount, stats.NonFlatWorkContourInProgressCount);
				Context.Telemetry.RecordEvent_SRA_Simulation_InProgress_Tasks(stats.TaskCount, stats.InProgressTaskCount);
			}
			catch (Exception e)
			{
				string errorString = $"SRA - {System.Reflection.MethodBase.GetCurrentMethod().Name} failed due to error: {e.Message}";
				Context.DebugLog.WriteText(errorString, false);
			}
		}

		/// <summary>
		/// Records the first schedule's settings flags as empty-valued keys, and its task, summary,
		/// link and resource counts only when exactly one schedule is loaded. Errors are logged and
		/// swallowed.
		/// </summary>
		private void RecordSRASimulation(Dictionary<string, string> p_TelemetryCustomData)
		{
			try
			{
				if (Context.Telemetry.Permission == PrisalinTelemetryPermission.Refused)
				{
					return;
				}

				SRASchedule schedule = m_SraSchedule?.FirstOrDefault();
				if (schedule != null)
				{
					ScheduleStatistics stats = schedule.ScheduleStatistics;

					// save some telemetry
					if (stats.PercentCompleteChecked)
					{
						p_TelemetryCustomData.Add("sra_setting_UsePercentComplete", "");
					}
					if (stats.CalculateCriticalIndexChecked)
					{
						p_TelemetryCustomData.Add("sra_setting_CalculateCriticalIndex", "");
					}
					if (stats.CalculateCostChecked)
					{
						p_TelemetryCustomData.Add("sra_setting_CalculateCost", "");
					}

					// only record these if 1 model
					if ((m_SraSchedule.Count == 1))
					{
						p_TelemetryCustomData.Add("sra_num_tasks", stats.TaskCount.ToString());
						p_TelemetryCustomData.Add("sra_num_summary_tasks", stats.SummaryCount.ToString());
						p_TelemetryCustomData.Add("sra_link_count", stats.LinkCount.ToString());
						p_TelemetryCustomData.Add("sra_resources_count", stats.ResourceCount.ToString());
					}
				}
			}
			catch (Exception e)
			{
				string errorString = $"SRA - {System.Reflection.MethodBase.GetCurrentMethod().Name} failed due to error: {e.Message}";
				Context.DebugLog.WriteText(errorString, false);
			}
		}

		/// <summary>
		/// Records the report event only when telemetry is allowed and a workbook is active; errors
		/// are logged and swallowed.
		/// </summary>
		private void RecordSRAProbabilisticGanttReport()
		{
			try
			{
				if (Context.Telemetry.Permission == PrisalinTelemetryPermission.Refused)
				{
					return;
				}
				var wb = Context.ExcelApplication.ActiveWorkbook;
				if (wb == null)
				{
					return;
				}

				Context.Telemetry.RecordEvent_SRA_Reports_CreateProbabilisticGanttReport();
			}
			catch (Exception e)
			{
				string errorString = $"SRA - {System.Reflection.MethodBase.GetCurrentMethod().Name} failed due to error: {e.Message}";
				Context.DebugLog.WriteText(errorString, false);
			}
		}

		/// <summary>
		/// Shows the probabilistic report options for the active workbook's schedule and, on
		/// confirmation, builds the Gantt task list and creates the report. Without a schedule it
		/// shows a message and returns.
		/// </summary>
		public void DisplayProbabilisticGanttReportOptions()
		{
			Workbook workbook = Context.ExcelApplication.ActiveWorkbook;

			if (workbook == null)
			{
				return;
			}

			SRASchedule schedule = GetSRASchedule(workbook, true, System.Reflection.MethodBase.GetCurrentMethod().Name);

			bool exists = schedule != null;

			if (!exists)
			{
				Context.DisplayAppMessage(Utility.LocalizeMessage(Context, "NoSRAModelInTheWorkbook"));
				return;
			}
			SRASettings settings = exists ? schedule.Settings : Utility.GetCurrentSRASettings(this, !exists);

			OperationState previousOpState = OperationState;

			try
			{
				ReportSettings reportSettings = settings.ReportSettings;
				if (SRAProbabilisticReportOptionsController.Display(Context, reportSettings, settings.CalculateCriticalPath))
				{
					bool reportGenerated = false;
					// SimulationResultIndex is reduced by one before the call, so the first result
					// in the settings maps to index 0.
					List<IGanttTask> tasks = schedule.Schedule.GanttTasksReport(reportSettings.SimulationResultIndex - 1, out reportGenerated, reportSettings.StartDatesPercentile, reportSettings.FinishDatesPercentile, reportSettings.StartDatesStatistic, reportSettings.FinishDatesStatistic);
					string projectName = string.Empty;
					string filename = (!string.IsNullOrWhiteSpace(schedule.ImportSettings.FileLocation)) ? Path.GetFileName(schedule.ImportSettings.FileLocation) : null;

					// GeneratingReport makes SRACalculate_FromExcel bypass the schedule
					// calculation while the report is written; finally restores the earlier state
					// on every path.
					OperationState = OperationState.GeneratingReport;
					ReportServer.CreateProbabilisticGanttReport(Context, tasks, reportSettings.StartDatesPercentile, reportSettings.StartDatesStatistic, reportSettings.FinishDatesPercentile,
						reportSettings.FinishDatesStatistic, reportSettings.DisplayCriticalIndex, reportSettings.HighlightCriticalTasksWithCriticalIndexGT,
						reportSettings.ReportPlacement, schedule.Workbook, schedule.Workbook.Name, filename, reportSettings.HighlightCriticalIndexValue);
					RecordSRAProbabilisticGanttReport();
				}
			}
			catch (PalDisplayableException e)
			{
				Context.DisplayAppMessage(e.Message);
			}
			finally
			{
				OperationState = previousOpState;
			}
		}
	}
}
