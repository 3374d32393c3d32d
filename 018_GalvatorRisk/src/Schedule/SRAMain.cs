/*
 * Imports a project schedule file into an Excel workbook, keeps every loaded schedule in one
 * shared list keyed by a unique key, and answers worksheet calculation requests by pushing
 * durations and dates into the matching schedule and returning the recalculated values. On import
 * the source file is embedded in the workbook, a hidden sheet records its key and a version
 * header, and three task sheets are filled; when the workbook is reopened
 * ReadSerializationRecordsFromWorkbook rebuilds the schedule from those pieces. A setup macro in
 * the add-in runs when the list goes from empty to holding a schedule, and a remove macro runs
 * before the last one is removed. During a simulation, PrepareForSimulationRun,
 * HandleSimulationCallback and FinishSimulationRun must bracket the iterations so that
 * CalculateSchedule can record per-iteration critical-path statistics.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Office.Interop.Excel;
using Microsoft.Win32;
using Galvator.DT.Core;
using Galvator.DT.CoreUI;
using Galvator.DT.Simulation;
using Galvator.DT.XLUtil;
using Galvator.Risk.Main;
using Range = Microsoft.Office.Interop.Excel.Range;
using DialogResult = System.Windows.Forms.DialogResult;
using View = Microsoft.Office.Interop.Excel.View;

namespace Galvator.Risk.Schedule
{
    public class SRAMain: IDisposable
    {
        /// <summary>
        /// Macro in the add-in, run by NewSchedule or ReconstituteSchedule when the schedule list
        /// is still empty.
        /// </summary>
        private const string SETUP_AFTER_ITER_MACRO_NAME = "SetupSRAAfterIterMacroName";
        /// <summary>
        /// Macro in the add-in, run by RemoveSchedule just before the last schedule in the list is
        /// dropped.
        /// </summary>
        private const string REMOVE_AFTER_ITER_MACRO_NAME = "RemoveSRAAfterIterMacroName";
        /// <summary>
        /// Hidden sheet holding the version header and the schedule key; its mere presence is what
        /// IsSRAWorkbook tests.
        /// </summary>
        private const string SERIALIZATION_WORKSHEET_NAME = "ro_SRA_Main";
        /// <summary>
        /// Name under which the source file is stored inside the workbook, e.g. key "K1" gives
        /// "ro_SRA_K1"; NewSchedule writes it, ReconstituteSchedule reads it and CleanupSchedule
        /// deletes it.
        /// </summary>
        private const string PERSISTED_DATA_NAME_TEMPLATE = "ro_SRA_{0}";
        /// <summary>
        /// The header fills A1:B3 and is followed by one blank row, so the record label lands in A5
        /// and the key in the next cell, B5.
        /// </summary>
        private const string SERIALIZATION_UNIQUEID_LOC = "B5"; //Header defined range:A1 = "UniqueID";
        /// <summary>
        /// Registry value that remembers the last chosen schedule file between imports.
        /// </summary>
        private const string RECENT_FILE_NAME_REGISTRY_KEY = "SRA0";
        private const string SERIALIZATION_HEADER_DEFINED_NAME = "SRASerializationHeader";
        private const string SERIALIZATION_SCHEDULE_RECORDS_DEFINED_NAME = "SRAScheduleRecords";
        /// <summary>
        /// Reading compares only the major version and rejects any other value, newer or older; the
        /// minor version is written but not checked on read.
        /// </summary>
        private const int SERIALIZATION_MAJOR_VERSION = 8;
        private const int SERIALIZATION_MINOR_VERSION = 2;
        private const int PERSISTENCE_COLUMN_PRIMARY_REFERENCE = 1;
        /// <summary>
        /// Created lazily by the first import or reconstitution, so it may be null; entries are
        /// found by UniqueKey or by workbook name.
        /// </summary>
        private List<SRASchedule> m_SraSchedule;
        /// <summary>
        /// Set only while ImportSchedule runs; NewSchedule, InsertTasks and the UpdateProgress
        /// helpers dereference it, so they can be called only within an import.
        /// </summary>
        private IMultiStepProgressWindow m_ProgressWindow;
        /// <summary>
        /// One-based iteration number: PrepareForSimulationRun resets it to 1 and
        /// HandleSimulationCallback advances it; it selects the block of CriticalIndexData rows
        /// that CalculateSchedule fills.
        /// </summary>
        private int m_CurrentSimulationNumber = 1;

        /// <summary>
        /// True only between PrepareForSimulationRun and FinishSimulationRun; critical data is
        /// recorded only while it is set.
        /// </summary>
        private bool m_SimulationIsRunning = false;
        /// <summary>
        /// Row cursor into CriticalIndexData, recomputed from the iteration number at the start of
        /// each recording pass.
        /// </summary>
        private int m_CriticalDataIndex = 0;
        private RiskContext Context { get; set; }

        protected SRAMain()
        {
        }

        #region Singleton

        private static SRAMain s_Instance = null;
        private static readonly object s_Padlock = new object();

        /// <summary>
        /// The context from the first successful call is kept; later calls must still pass a
        /// non-null context, but theirs is ignored.
        /// </summary>
        public static SRAMain Instance(RiskContext p_Context)
        {
            if (p_Context == null)
            {
                throw new ArgumentException("RiskContext");
            }

            // The lock makes concurrent first calls agree on a single instance.
            lock (s_Padlock)
            {
                if (s_Instance == null)
                {
                    s_Instance = new SRAMain { Context = p_Context };
                }
                return s_Instance;
            }
        }
        #endregion

        #region IDisposable Implementation

        public void Dispose()
        {

        }
        #endregion IDisposable Implementation

        public static bool IsSRAWorkbook(Workbook p_Workbook)
        {
            return RiskWorksheet.GetExistingSheetFromName(p_Workbook, SERIALIZATION_WORKSHEET_NAME) != null;
        }

        /// <summary>
        /// SRACalculate finds a schedule by its workbook name, so after a rename the stored name
        /// must be refreshed here; the workbook must carry the hidden sheet, because
        /// RetrieveUniqueKey reads from it directly.
        /// </summary>
        public void UpdateWorkbookName(Workbook p_Workbook)
        {
            var SRAScheduleToUpdate = m_SraSchedule?.FirstOrDefault(schedule => schedule.UniqueKey == RetrieveUniqueKey(p_Workbook));
            if (SRAScheduleToUpdate != null)
            {
                SRAScheduleToUpdate.Settings.WorkbookName = p_Workbook.Name;
            }
        }

        /// <summary>
        /// Reads the key that WriteScheduleSerializationRecords placed in B5 of the hidden sheet.
        /// </summary>
        private string RetrieveUniqueKey(Workbook p_Workbook)
        {
            Worksheet li_hidden_ws = RiskWorksheet.GetExistingSheetFromName(p_Workbook, SERIALIZATION_WORKSHEET_NAME);
            return li_hidden_ws.Range[SERIALIZATION_UNIQUEID_LOC].Value;
        }

        public void ImportSchedule(bool p_DefaultOutputs, bool p_DefaultInputs)
        {

            // Timing is only written to the debug log when the method ends.
            Stopwatch stopWatch = new Stopwatch();
            // Holds the saved calculation mode only while it is overridden; once it is set back to
            // null, the finally block knows that no restore is needed.
            XlCalculation? originalMSProjectCalculationMode = null;
            try
            {
                Workbook workbookToPlaceSchedule = null;
                string workbookUniqueKey = null;
                SRASettings m_CurrentSRASettings = null;

                // BypassScheduleRecalc starts true, so SRACalculate hands inputs back unchanged
                // while the task sheets and their array formula are being written; it is cleared
                // only after a complete, uncanceled import.
                m_CurrentSRASettings = new SRASettings
                {
                    BypassScheduleRecalc = true,
                    TrackCriticalData = true,
                    DefaultOutputs = p_DefaultOutputs,
                    DefaultInputs = p_DefaultInputs
                };

                // Prefills the file dialog with the last imported file; when no value is stored,
                // an empty string comes back.
                var registryKeyFileName = ReadFromRegistry(RECENT_FILE_NAME_REGISTRY_KEY);


                // The callback is the only place FileLocation is set; if the dialog ends without a
                // choice, it stays empty and the whole import is skipped.
                SRAFileSelectorDialogController.Display(Context, registryKeyFileName,
                    p_FileLocation => { m_CurrentSRASettings.FileLocation = p_FileLocation; });

                if (!string.IsNullOrEmpty(m_CurrentSRASettings.FileLocation))
                {
                    // Remembered before reading, so the path is kept even if the import later
                    // fails or is canceled.
                    RegistryUtil.WriteValue(RegistryKey, RECENT_FILE_NAME_REGISTRY_KEY, m_CurrentSRASettings.FileLocation);
                    m_ProgressWindow = ShowComplexProgressWindow("Reading Schedule", p_Cancelable: true);

                    stopWatch.Start();
                    // Get the timings
                    Context.DebugLog.WriteText("SRAMain.ImportSchedule - Start");
                    // Saved so it can be restored either on success or, in the finally block,
                    // after a cancel or an exception.
                    originalMSProjectCalculationMode = Context.ExcelApplication.Calculation;
                    // speed up by not: recalculating the sheet formula calcuations
                    Context.ExcelApplication.Calculation = XlCalculation.xlCalculationManual;
                    // and don't update the screen while we are processing the xml msproject file. 
                    // Later in this macro, we enable screen updating after processing is complete.
                    Context.ExcelApplication.ScreenUpdating = false;

                    // Sets the overall progress to step 1 of 4; later calls pass only the current
                    // count and keep this maximum.
                    UpdateProgress(4, 1, "Reading Schedule");

                    // One workbook holds one schedule (the hidden sheet and the task sheet names
                    // are fixed), so once any schedule is loaded, a new import is forced into a
                    // new workbook; otherwise the settings' default placement applies.
                    if (m_SraSchedule?.Count > 0)
                    {
                        m_CurrentSRASettings.Placement = SchedulePlacement.NewWorkbook;
                    }

                    switch (m_CurrentSRASettings.Placement)
                    {
                        case SchedulePlacement.ActiveWorkbook:
                            workbookToPlaceSchedule = Context.ExcelApplication.ActiveWorkbook;
                            break;
                        case SchedulePlacement.NewWorkbook:
                            
                            workbookToPlaceSchedule = XLWorkbook.Create(Context.ExcelApplication);
                            // force the new workbook window to activate
                            workbookToPlaceSchedule.Activate();
                            break;
                        default:
                            throw new ArgumentOutOfRangeException("Placement");
                    }

                    // Registers the schedule and stores its records and source file; if canceled,
                    // it has already rolled itself back but still returns the key.
                    workbookUniqueKey = NewSchedule(m_CurrentSRASettings, workbookToPlaceSchedule);

                    if (!m_ProgressWindow.Canceled)
                    {
                        UpdateProgress(3, "Reading Tasks");
                        InsertTasks(workbookUniqueKey, workbookToPlaceSchedule);
                        if (!m_ProgressWindow.Canceled)
                        {
                            // restore calculation states
                            Context.ExcelApplication.Calculation = originalMSProjectCalculationMode.Value;
                            Context.ExcelApplication.ScreenUpdating = true;
                            // Cleared so the finally block does not restore the calculation mode a
                            // second time.
                            originalMSProjectCalculationMode = null;
                            m_CurrentSRASettings.BypassScheduleRecalc = false;
                            UpdateProgress(4, "Finished");
                        }
                    }
                }

                // A cancel at any stage removes the three task sheets and undoes the schedule
                // registration and storage.
                if(m_ProgressWindow != null && m_ProgressWindow.Canceled)
                {
                    CleanupWorksheet(workbookToPlaceSchedule, "Schedule");
                    CleanupWorksheet(workbookToPlaceSchedule, "Model");
                    CleanupWorksheet(workbookToPlaceSchedule, "ProjectFieldVal");
                    CleanupSchedule(workbookToPlaceSchedule, workbookUniqueKey);
                }

            }
            catch (Exception e)
            {
                // Display any errors
                Context.DisplayAppException(e, "Unable to import schedule.");
            }
            finally
            {
                // Logged before Stop, while the stopwatch is still running, so the time includes
                // the cleanup above.
                Context.DebugLog.WriteText($"SRAMain.ImportSchedule - Complete {FormatElapsedTime(stopWatch.Elapsed)}");

                stopWatch.Stop();
                // Restores Excel only when the success path did not already do so, e.g. after a
                // cancel or an exception.
                if (originalMSProjectCalculationMode.HasValue)
                {
                    Context.ExcelApplication.Calculation = originalMSProjectCalculationMode.Value;
                    Context.ExcelApplication.ScreenUpdating = true;
                }
                if (m_ProgressWindow != null)
                {
                    m_ProgressWindow.Close();
                    m_ProgressWindow = null;
                }

                // Forces a collection and runs finalizers after the import.
                GCUtil.CollectAndRunFinalizers();
            }
        }

        /// <summary>
        /// Moves CalculateSchedule on to the next block of critical-data rows for the following
        /// iteration.
        /// </summary>
        public void HandleSimulationCallback()
        {
            m_CurrentSimulationNumber++;
        }

        /// <summary>
        /// Formats as hh:mm:ss plus hundredths, e.g. 1 h 2 min 3 s 456 ms gives 45.6 hundredths,
        /// rounded by "00" to "01:02:03.46".
        /// </summary>
        private static string FormatElapsedTime(TimeSpan ts)
        {
            string elapsedTime = $"{ts.Hours:00}:{ts.Minutes:00}:{ts.Seconds:00}.{ts.Milliseconds / 10.0:00}";
            Console.WriteLine("RunTime " + elapsedTime);

            return elapsedTime;
        }

        /// <summary>
        /// Builds the schedule from the chosen file, writes the hidden sheet, adds the schedule to
        /// the list and embeds the file, checking for cancel between stages; on cancel,
        /// CleanupSchedule undoes whatever was done. The key is returned in every case so the
        /// caller can clean up too.
        /// </summary>
        private string NewSchedule(SRASettings p_SRASettings, Workbook p_Workbook)
        {
            if (p_SRASettings == null)
            {
                throw new ArgumentException("SRASettings");
            }

            if (p_Workbook == null)
            {
                throw new ArgumentException("Workbook");
            }

            UpdateStepProgress(4, 1, "Creating Schedule");

            string uniqueKey;
            ExcelInternalDataStorage excelStorage = new ExcelInternalDataStorage();

            if (m_SraSchedule == null)
            {
                //Setup collection of Schedules
                m_SraSchedule = new List<SRASchedule>();
            }

            // Paired with RemoveSchedule, which runs the remove macro when the count drops back
            // from one to zero.
            if (m_SraSchedule.Count == 0)
            {
                Context.ExcelApplication.Run("Risk.xla!" + SETUP_AFTER_ITER_MACRO_NAME);
            }

            var schedule = new SRASchedule(Context, p_SRASettings);
            uniqueKey = schedule.UniqueKey;
            // Stored for SRACalculate, which matches a calling workbook to its schedule by this
            // name.
            p_SRASettings.WorkbookName = p_Workbook.Name;
            if (!m_ProgressWindow.Canceled)
            {
                UpdateStepProgress(2, "Adding Data");

                PersistSerializationRecordsToWorkbook(p_Workbook, uniqueKey);

                m_SraSchedule.Add(schedule);
                if (!m_ProgressWindow.Canceled)
                {
                    UpdateStepProgress(3, "Saving Data");

                    // Embeds the source file so ReconstituteSchedule can extract it again when the
                    // saved workbook is reopened.
                    excelStorage.WriteFileIntoStorage(p_Workbook, p_SRASettings.FileLocation,
                        string.Format(PERSISTED_DATA_NAME_TEMPLATE, uniqueKey));

                    if (!m_ProgressWindow.Canceled)
                    {
                        UpdateStepProgress(4, "Finished");
                    }
                }
            }

            if (m_ProgressWindow.Canceled)
            {
                CleanupSchedule(p_Workbook, uniqueKey);
            }

            return uniqueKey;
        }

        /// <summary>
        /// An empty key means nothing was registered, so there is nothing to undo. Otherwise it
        /// drops the schedule from the list, deletes the hidden sheet and deletes the embedded
        /// file; any exception is swallowed, so a cancel never reports an error from the cleanup
        /// itself.
        /// </summary>
        private void CleanupSchedule(Workbook p_Workbook, string p_UniqueKey)
        {
            if (string.IsNullOrEmpty(p_UniqueKey))
            {
                return;
            }

            try
            {
                RemoveSchedule(p_UniqueKey);

                Worksheet li_hidden_ws =
                    RiskWorksheet.GetExistingSheetFromName(p_Workbook, SERIALIZATION_WORKSHEET_NAME);

                if (li_hidden_ws != null)
                {
                    RiskWorksheet.DeleteSilently(li_hidden_ws);
                }

                ExcelInternalDataStorage excelStorage = new ExcelInternalDataStorage();
                excelStorage.DeleteStorage(p_Workbook, string.Format(PERSISTED_DATA_NAME_TEMPLATE, p_UniqueKey));
            }
            catch (Exception)
            {
                //supress - Object reference not set problem
            }
        }

        /// <summary>
        /// Deletes the named sheet if present and ignores any failure, so it can run after a
        /// partial import.
        /// </summary>
        private void CleanupWorksheet(Workbook p_Workbook, string p_Name)
        {
            try
            {
                Worksheet workSheet = RiskWorksheet.GetExistingSheetFromName(p_Workbook, p_Name);

                if (workSheet != null)
                {
                    RiskWorksheet.DeleteSilently(workSheet);
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Adds the three task sheets, names a header range and a data range on each, and fills
        /// them from the schedule's field lists. Excel inserts each new sheet before the active
        /// one, so the tab order ends up as Schedule, Model, ProjectFieldVal.
        /// </summary>
        private void InsertTasks(string p_UniqueKey, Workbook p_Workbook)
        {
            if (string.IsNullOrEmpty(p_UniqueKey))
            {
                throw new ArgumentException("UniqueKey");
            }

            if (p_Workbook == null)
            {
                throw new ArgumentException("Workbook");
            }

            var schedule = m_SraSchedule.First(scheduleOut => scheduleOut.UniqueKey == p_UniqueKey);

            if (schedule == null)
            {
                throw new ArgumentException("Schedule");
            }
            // insert the worksheets
            Worksheet origDataSheet = p_Workbook.Worksheets.Add();
            // These sheet names are fixed: ReconstituteSchedule and CleanupWorksheet look the
            // sheets up by name, and the array formula refers to Model!.
            origDataSheet.Name = "ProjectFieldVal";
            origDataSheet.Visible = XlSheetVisibility.xlSheetHidden;
            schedule.Settings.TaskOriginalDataWS =  origDataSheet;

            Worksheet modelSheet = p_Workbook.Worksheets.Add();
            modelSheet.Name = "Model";
            schedule.Settings.TaskModelWS = modelSheet;

            Worksheet workSheet = p_Workbook.Worksheets.Add();
            workSheet.Name = "Schedule";
            schedule.Settings.TaskScheduleWS = workSheet;

            // set up ranges for tasks
            origDataSheet = schedule.Settings.TaskOriginalDataWS;
            // Ranges are sized by field count and task count; e.g. 5 fields and 10 tasks give
            // header A1:E1 and data A2:E11.
            schedule.ProjectFieldValHeaderRange = origDataSheet.Range["A1",
                $"{Utility.GetExcelColumnName(schedule.TaskProjectFieldValFields.Count)}1"];
            schedule.ProjectFieldValHeaderRange.Name =
                $"{origDataSheet.Name}_{"ProjectFieldValHeaderRange"}";

            // Row n+1 is the last data row, because row 1 holds the header.
            schedule.ProjectFieldValRange = origDataSheet.Range["A2",
                $"{Utility.GetExcelColumnName(schedule.TaskProjectFieldValFields.Count)}{(schedule.Schedule.Tasks.Count + 1)}"];
            schedule.ProjectFieldValRange.Name = $"{origDataSheet.Name}_{"ProjectFieldValRange"}";

            // Skips the first column and drops the last one; with 5 fields it is B2:D11, the three
            // columns that SRACalculate passes to checkEquality.
            schedule.ProjectFieldValRange_Compare = origDataSheet.Range["B2",
                $"{Utility.GetExcelColumnName(schedule.TaskProjectFieldValFields.Count - 1)}{(schedule.Schedule.Tasks.Count + 1)}"];
            schedule.ProjectFieldValRange_Compare.Name = $"{origDataSheet.Name}_{"ProjectFieldValCompareRange"}";
            // Write tasks to worksheet
            schedule.InsertTasksIntoWorksheet(schedule.ProjectFieldValHeaderRange, schedule.ProjectFieldValRange, "Inserting ProjectFieldVal",
                p_Count => { m_ProgressWindow.MaxStepCount = p_Count; },
                p_Count => { m_ProgressWindow.CurrentStepCount = p_Count; },
                p_Text => { m_ProgressWindow.ProgressStepText = p_Text; }, () => m_ProgressWindow.Canceled,
                schedule.TaskProjectFieldValFields);

            origDataSheet.Columns.AutoFit();

            modelSheet = schedule.Settings.TaskModelWS;
            schedule.ModelHeaderRange = modelSheet.Range["A1",
                $"{Utility.GetExcelColumnName(schedule.ModelFields.Count)}1"];
            schedule.ModelHeaderRange.Name =
                $"{modelSheet.Name}_{"ModelHeaderRange"}";

            schedule.ModelRange = modelSheet.Range["A2",
                $"{Utility.GetExcelColumnName(schedule.ModelFields.Count)}{(schedule.Schedule.Tasks.Count + 1)}"];
            schedule.ModelRange.Name = $"{modelSheet.Name}_{"ModelRange"}";

            schedule.InsertTasksIntoWorksheet(schedule.ModelHeaderRange, schedule.ModelRange, "Inserting Model",
                p_Count => { m_ProgressWindow.MaxStepCount = p_Count; },
                p_Count => { m_ProgressWindow.CurrentStepCount = p_Count; },
                p_Text => { m_ProgressWindow.ProgressStepText = p_Text; }, () => m_ProgressWindow.Canceled,
                schedule.ModelFields);

            modelSheet.Columns.AutoFit();



            workSheet = schedule.Settings.TaskScheduleWS;
            schedule.ScheduleHeaderRange = workSheet.Range["A1",
                $"{Utility.GetExcelColumnName(schedule.ScheduleFields.Count)}1"];
            schedule.ScheduleHeaderRange.Name =
                $"{workSheet.Name}_{"ScheduleHeaderRange"}";

            schedule.ScheduleRange = workSheet.Range["A2",
                $"{Utility.GetExcelColumnName(schedule.ScheduleFields.Count)}{(schedule.Schedule.Tasks.Count + 1)}"];
            schedule.ScheduleRange.Name = $"{workSheet.Name}_{"ScheduleRange"}";
            schedule.InsertTasksIntoWorksheet(schedule.ScheduleHeaderRange, schedule.ScheduleRange, "Inserting Schedule",
                p_Count => { m_ProgressWindow.MaxStepCount = p_Count; },
                p_Count => { m_ProgressWindow.CurrentStepCount = p_Count; },
                p_Text => { m_ProgressWindow.ProgressStepText = p_Text; }, () => m_ProgressWindow.Canceled,
                schedule.ScheduleFields);

            workSheet.Columns.AutoFit();


            // Writes one array formula over E2:G(n+1), three columns wide like the duration, start
            // and end columns that CalculateSchedule reads, fed from the same rows of the Model
            // sheet.
            workSheet.Range["E2", $"G{schedule.Schedule.Tasks.Count + 1}"].FormulaArray =
                $"=RiskCalculateSchedule(Model!E2: G{(schedule.Schedule.Tasks.Count + 1)}, 2)";

        }
        /// <summary>
        /// Returns false when the key is not loaded; the remove macro runs before the last schedule
        /// leaves the list, mirroring the setup macro run when the first is added.
        /// </summary>
        private bool RemoveSchedule(string p_UniqueKey)
        {
            if (p_UniqueKey == null)
            {
                throw new ArgumentException("UniqueKey");
            }

            var schedule = m_SraSchedule?.FirstOrDefault(scheduleOut => scheduleOut.UniqueKey == p_UniqueKey);

            if (schedule == null)
            {
                return false;
            }

            if (m_SraSchedule.Count == 1)
            {
                Context.ExcelApplication.Run("Risk.xla!" + REMOVE_AFTER_ITER_MACRO_NAME);
            }

            return m_SraSchedule.Remove(schedule);
        }

        /// <summary>
        /// Returns true for a workbook without the hidden sheet, since there is nothing to release;
        /// otherwise it returns whether the schedule under the stored key was found and removed.
        /// </summary>
        public bool HandleCloseWorkbook(Workbook p_Workbook)
        {
            Worksheet dataWorksheet = RiskWorksheet.GetExistingSheetFromName(p_Workbook, SERIALIZATION_WORKSHEET_NAME);
            if (dataWorksheet == null)
            {
                return true;
            }

            string uniqueKey = dataWorksheet.Range[SERIALIZATION_UNIQUEID_LOC].Value;
            return RemoveSchedule(uniqueKey);
        }

        /// <summary>
        /// Finds the schedule whose cleansed workbook name matches the calling location; index
        /// counts its position, e.g. a match on the second entry gives 1. With no match it returns
        /// null. With the bypass flag set, or with input equal to the original project values, the
        /// input comes back unchanged. Otherwise the schedule is recalculated with its task sheets
        /// unprotected.
        /// </summary>
        public object SRACalculate(object p_InputData, object p_CallingLocation)
        {
            Context.DebugLog.WriteText("SRAMain.SRACalculate - Start");
            int index = 0;
            bool bypassRecalc = false;
            bool scheduleFound = false;
            if (m_SraSchedule != null)
            {
                foreach (SRASchedule sraSchedule in m_SraSchedule)
                {
                    if (Utility.CleanseWorkbookName(sraSchedule.Settings.WorkbookName) == Utility.CleanseWorkbookName(p_CallingLocation.ToString()))
                    {
                        scheduleFound = true;
                        bypassRecalc = sraSchedule.Settings.BypassScheduleRecalc;
                        if (bypassRecalc)
                        {
                            break;
                        }
                        // The input is compared with the ProjectFieldVal compare range over 3
                        // columns and every task row; if nothing differs from the imported values,
                        // no recalculation is needed.
                        if (checkEquality((Array)p_InputData, (Array)sraSchedule.ProjectFieldValRange_Compare.Value2, 3, sraSchedule.Schedule.Tasks.Count))
                        {
                            bypassRecalc = true;
                        }
                        break;
                    }
                    ++index;
                }
            }
            if (!scheduleFound)
                return null;
            if (bypassRecalc)
            {
                Context.DebugLog.WriteText("SRAMain.SRACalculate - Bypass");
                return p_InputData;
            }
            ((_Worksheet)m_SraSchedule[index].Settings.TaskScheduleWS).Unprotect();
            ((_Worksheet)m_SraSchedule[index].Settings.TaskModelWS).Unprotect();
            Array array = CalculateSchedule(m_SraSchedule[index], (Array)p_InputData);
            ((_Worksheet)m_SraSchedule[index].Settings.TaskScheduleWS).Protect();
            ((_Worksheet)m_SraSchedule[index].Settings.TaskModelWS).Protect();
            Context.DebugLog.WriteText("SRAMain.SRACalculate - Complete");
            return array;
        }

        /// <summary>
        /// Returns false at the first differing cell or when the element counts differ; both arrays
        /// must have at least taskCount rows and columnCount columns.
        /// </summary>
        private bool checkEquality(Array a1, Array a2, int columnCount, int taskCount) {
            bool equality = false;

            if (a1.Length == a2.Length) {
                // Both loops run from 1 to the count inclusive, matching Excel's 1-based arrays.
                // For example, with columnCount 3 columns 1 to 3 are checked.
                for (int i = 1; i <= taskCount; i++) {
                    for (int j = 1; j <= columnCount; j++) {
                        if (!a1.GetValue(i, j).Equals(a2.GetValue(i, j))) {
                            return false;
                        }
                    }
                }

                return true;
            }

            return equality;
        }
        
        /// <summary>
        /// Clears the previous run's critical data for every open workbook that has both the hidden
        /// sheet and a loaded schedule, then resets the iteration number and the row cursor and
        /// starts recording.
        /// </summary>
        public void PrepareForSimulationRun()
        {
            foreach (var wb in Context.ExcelApplication.Workbooks)
            {                
                if (IsSRAWorkbook((Workbook)wb))
                {
                    var sraSchedule = m_SraSchedule?.FirstOrDefault(schedule => schedule.UniqueKey == RetrieveUniqueKey((Workbook)wb));
                    if(sraSchedule != null)
                    sraSchedule.CleanupCriticalIndexData((Workbook)wb);
                }
            }
            m_CurrentSimulationNumber = 1;
            m_SimulationIsRunning = true;
            m_CriticalDataIndex = 0;

        }

        /// <summary>
        /// Writes the accumulated critical data into each matching open workbook and stops
        /// recording for later calculations.
        /// </summary>
        public void FinishSimulationRun()
        {
            foreach (var wb in Context.ExcelApplication.Workbooks)
            {
                if (IsSRAWorkbook((Workbook)wb))
                {
                    var sraSchedule = m_SraSchedule?.FirstOrDefault(schedule => schedule.UniqueKey == RetrieveUniqueKey((Workbook)wb));
                    if (sraSchedule != null)
                        sraSchedule.PersistCriticalIndexData((Workbook)wb);
                }
            }
            m_SimulationIsRunning = false;
        }

        /// <summary>
        /// Input rows follow the task order, including summary tasks, with columns 1 = duration, 2
        /// = start and 3 = end as OLE Automation dates. Non-summary tasks take these values, the
        /// schedule is recalculated, and every row is overwritten with the result. results refers
        /// to the same array as the input, so the caller's array is changed in place.
        /// </summary>
        private Array CalculateSchedule(SRASchedule p_sraSchedule, Array p_InputData)
        {
            // Initialize the returned values with our input data values
            Array results = p_InputData;

            // Switch to manual calculation for performance
            p_sraSchedule.Schedule.SetCalculationMode(CalculationMode.CalculationManual);
            
            int taskIndex = 1;

            // Update tasks that do not have durations defined by the summary task
            foreach (ITask task in p_sraSchedule.Schedule.Tasks)
            {
                // Summary tasks are skipped here but still consume a row, because taskIndex
                // advances for every task.
                if (!task.IsSummary)
                {

                    // A changed duration takes priority; the end date is applied only when the
                    // duration matches. E.g. if duration 5 is unchanged and the end cell differs
                    // from the task's end, EndDate is set.
                    if (task.Duration != Convert.ToDouble(results.GetValue(taskIndex, 1)))
                    {
                        task.Duration = Convert.ToDouble(results.GetValue(taskIndex, 1));
                    }
                    else
                    {
                        if (task.EndDate != DateTime.FromOADate(Convert.ToDouble(results.GetValue(taskIndex, 3))))
                        {
                            task.EndDate = DateTime.FromOADate(Convert.ToDouble(results.GetValue(taskIndex, 3)));
                        }
                    }
                    
                    // The start date is applied in both branches, after the duration or end date.
                    if(task.StartDate != DateTime.FromOADate(Convert.ToDouble(results.GetValue(taskIndex, 2))))
                    {
                        task.StartDate = DateTime.FromOADate(Convert.ToDouble(results.GetValue(taskIndex, 2)));
                    }
                }

                taskIndex++;
            }

            // Update summary task dates
            p_sraSchedule.Schedule.Recalculate();

            // Update results with the schedule calculation
            taskIndex = 1;
            foreach (ITask task in p_sraSchedule.Schedule.Tasks)
            {
                results.SetValue(task.Duration, taskIndex, 1);
                results.SetValue(task.StartDate, taskIndex, 2);
                results.SetValue(task.EndDate, taskIndex, 3);
                taskIndex++;
            }
            //Check for critical tasks - Do this always, will evaluate at end of simulation.
            
            if (p_sraSchedule.Settings.TrackCriticalData && m_SimulationIsRunning == true) {
                m_CriticalDataIndex = (this.m_CurrentSimulationNumber - 1) * p_sraSchedule.Schedule.Tasks.Count;
                foreach (ITask task in p_sraSchedule.Schedule.Tasks)
                {
                    p_sraSchedule.CriticalIndexData[m_CriticalDataIndex, 0] = m_CurrentSimulationNumber;
                    p_sraSchedule.CriticalIndexData[m_CriticalDataIndex, 1] = task.UniqueID;
                    if (p_sraSchedule.CriticalIndexData[m_CriticalDataIndex, 2] == 0 || task.StartDate.ToOADate() < p_sraSchedule.CriticalIndexData[m_CriticalDataIndex, 2]) {
                        p_sraSchedule.CriticalIndexData[m_CriticalDataIndex, 2] = task.StartDate.ToOADate();
                    }
                    if (p_sraSchedule.CriticalIndexData[m_CriticalDataIndex, 3] == 0 || task.EndDate.ToOADate() > p_sraSchedule.CriticalIndexData[m_CriticalDataIndex, 3]) {
                        p_sraSchedule.CriticalIndexData[m_CriticalDataIndex, 3] = task.EndDate.ToOADate();
                    }
                    if (task.IsSummary == false) {
                        p_sraSchedule.CriticalIndexData[m_CriticalDataIndex, 4] = p_sraSchedule.CriticalIndexData[m_CriticalDataIndex, 4] + Convert.ToInt32(task.IsCritical);
                    }
                    if (p_sraSchedule.CriticalIndexData[m_CriticalDataIndex, 5] == 0 || task.Duration < p_sraSchedule.CriticalIndexData[m_CriticalDataIndex, 5])
                    {
                        p_sraSchedule.CriticalIndexData[m_CriticalDataIndex, 5] = task.Duration;
                    }
                    if (p_sraSchedule.CriticalIndexData[m_CriticalDataIndex, 6] == 0 || task.Duration > p_sraSchedule.CriticalIndexData[m_CriticalDataIndex, 6])
                    {
                        p_sraSchedule.CriticalIndexData[m_CriticalDataIndex, 6] = task.Duration;
                    }
                    m_CriticalDataIndex += 1;
                }
            }
               
            return results;
        }

        /// <summary>
        /// Replaces any existing hidden sheet, so a workbook records only the most recent key; the
        /// header is written first, and the record is placed below it.
        /// </summary>
        private void PersistSerializationRecordsToWorkbook(Workbook p_Workbook, string p_UniqueKey)
        {
            Worksheet serializationWorksheet =
                RiskWorksheet.GetExistingSheetFromName(p_Workbook, SERIALIZATION_WORKSHEET_NAME);

            if (serializationWorksheet != null)
            {
                RiskWorksheet.DeleteSilently(serializationWorksheet);
            }

            serializationWorksheet = p_Workbook.Worksheets.Add();
            serializationWorksheet.Name = SERIALIZATION_WORKSHEET_NAME;

            // Set before hiding, only to make the labels readable if the sheet is unhidden.
            serializationWorksheet.Columns.ColumnWidth = 25;
            serializationWorksheet.Visible = XlSheetVisibility.xlSheetHidden;

            Range currentCell = serializationWorksheet.Range["A1"];

            currentCell = WriteSerializationHeader(currentCell);
            WriteScheduleSerializationRecords(currentCell, p_UniqueKey);

        }

        /// <summary>
        /// Writes the "Schedule Record" label, defines a sheet-level name over that row and puts
        /// the key in the cell right after the label, which is B5 when called from
        /// PersistSerializationRecordsToWorkbook.
        /// </summary>
        private void WriteScheduleSerializationRecords(Range p_CurrentCell, string p_UniqueKey)
        {
            // Write the lable column for the distribution header rows
            p_CurrentCell.Cell(1, 1).Value = "Schedule Record";
            p_CurrentCell = p_CurrentCell.Offset(0, 1);

            // Define a range of 1 column and all (remaining) rows. We'll assume ScheduleCount is small

            Range columnRange = p_CurrentCell.EntireRow.Resize(1, int.MinValue).EntireRow;

            // Create a defined name for the table range to make it easier to reference from VBA.
            columnRange.CreateDefinedName(SERIALIZATION_SCHEDULE_RECORDS_DEFINED_NAME, true, true);

            // Write the unique key of the schedule
            ((Range)columnRange.Rows[(1)]).Cell(1, 2).Value2 = p_UniqueKey;

            p_CurrentCell = p_CurrentCell.Offset(columnRange.Rows.Count + 1);
        }
        /// <summary>
        /// Rebuilds one schedule per row of the records range; rowIndex starts at 2 and advances
        /// per row, and a row whose read or reconstitution throws is skipped silently.
        /// </summary>
        private void ReadScheduleRecords(Range p_Range, Workbook p_Workbook)
        {
            int rowIndex = 2;

            foreach (Range theScheduleRecord in p_Range.Rows)
            {
                try
                {
                    string theUniqueName = theScheduleRecord.Cell(rowIndex).Value;
                    ReconstituteSchedule(theUniqueName, p_Workbook);
                }
                catch
                {
                    // ignored
                }

                rowIndex++;
            }
        }

        /// <summary>
        /// This function writes the serialization header records that are required for any version of the 
        /// persistence mechanism. Header records never change locations,i.e. they are always in the same relative cell locations.
        /// <para>Returns the current cell below the header data.</para>
        /// </summary>
        /// <param name="p_CurrentCell"></param>
        /// <returns></returns>
        private Range WriteSerializationHeader(Range p_CurrentCell)
        {
            // Define the defined name range and create a named range to make values easier to find.
            Range headerRange = p_CurrentCell.Resize(RowSize: 3, ColumnSize: 2);
            // The name is local to the sheet and replaces any previous one, so
            // ReadSerializationRecordsFromWorkbook can find the header again and read the major
            // version from its second row, second column.
            headerRange.CreateDefinedName(SERIALIZATION_HEADER_DEFINED_NAME, inLocalSheet: true, allowReplace: true);

            // define a cell in the headerrange and write a lable & header value
            Range currentHeaderCell = headerRange.Cell(1, 1);
            currentHeaderCell.Value = "Written By Version";
            currentHeaderCell.Cell(1, 2).Value = Context.Version.VersionString;

            // Write the serialization major version for this persisted data on disk
            currentHeaderCell = currentHeaderCell.Offset(1, 0);
            currentHeaderCell.Value = "Serialization Major Version";
            currentHeaderCell.Cell(1, 2).Value = SERIALIZATION_MAJOR_VERSION;
            // Now select the cell for the next header value

            // Write the serialization minor version for this persisted data on disk
            currentHeaderCell = currentHeaderCell.Offset(1, 0);
            currentHeaderCell.Value = "Serialization Minor Version";
            currentHeaderCell.Cell(1, 2).Value = SERIALIZATION_MINOR_VERSION;

            // Offsets by the three header rows plus one, leaving a blank row, so a call from A1
            // returns A5.
            p_CurrentCell = p_CurrentCell.Offset(headerRange.Rows.Count + 1);
            return p_CurrentCell;
        }

        /// <summary>
        /// Reads Serialized recordset from the workbook.
        /// </summary>
        /// <param name="p_RiskWB"></param>
        public void ReadSerializationRecordsFromWorkbook(RiskWorkbook p_RiskWB)
        {
            Workbook workbook = p_RiskWB.Workbook;
            Worksheet serializationWorksheet =
                RiskWorksheet.GetExistingSheetFromName(workbook, SERIALIZATION_WORKSHEET_NAME);

            if (serializationWorksheet == null)
            {
                return; // No error. It is OK if there are not serialized MSProject files to load
            }

            Range definedRange =
                RiskWorksheet.DefinedNameGetRange(serializationWorksheet, SERIALIZATION_HEADER_DEFINED_NAME);
            if (definedRange == null)
            {
                throw new Exception("UniqueKey");
            }

            // Now check the version of the serialized data.
            int majorVersionRead = Convert.ToInt32(definedRange.Cell(2, 2).Value);
            int serializationMajorVersion = SERIALIZATION_MAJOR_VERSION;

            if (majorVersionRead > serializationMajorVersion)
            {
                throw new Exception("Message_SerializationInfoIsNewerThanThisVersion");
            }

            if (majorVersionRead < serializationMajorVersion)
            {
                throw new Exception("Message_SerializationInfoIsOlderThanThisVersion");
            }

            definedRange =
                RiskWorksheet.DefinedNameGetRange(serializationWorksheet, SERIALIZATION_SCHEDULE_RECORDS_DEFINED_NAME);
            if (definedRange != null)
            {
                ReadScheduleRecords(definedRange, workbook);
            }
        }
        #region progressWindow
        /// <summary>
        /// With no explicit position, the window is placed relative to the parent form when one is
        /// given; it is shown modeless, so the caller keeps running and must close it.
        /// </summary>
        internal virtual IMultiStepProgressWindow ShowComplexProgressWindow(string p_InitialProgressText, string p_WindowCaption = null, Form p_ParentForm = null, FormPosition p_Position = null, bool p_Cancelable = false)
        {
            var progressWindow = new MultiStepProgressWindow(Context, p_Cancelable);

            IMultiStepProgressWindow progressForm = progressWindow;

            progressForm.ProgressText = p_InitialProgressText;
            if (p_WindowCaption != null)
                progressForm.WindowCaption = p_WindowCaption;

            if (p_Position == null && p_ParentForm != null)
                p_Position = new FormPosition(p_ParentForm.Handle, 1.0);

            Context.DisplayModelessWindow(progressWindow, p_ParentForm, p_Position);

            return progressForm;
        }

        private void UpdateProgress(int p_CurrentCount, string p_ProgressText)
        {
            UpdateProgress(0, p_CurrentCount, p_ProgressText);
        }

        /// <summary>
        /// A maximum of 0 means "keep the current maximum", so the two-argument overload only moves
        /// the counter; e.g. UpdateProgress(3, "Reading Tasks") keeps the 4 set earlier.
        /// </summary>
        private void UpdateProgress(int p_MaxCount, int p_CurrentCount, string p_ProgressText)
        {
            if (p_MaxCount != 0)
            {
                m_ProgressWindow.MaxCount = p_MaxCount;
            }

            m_ProgressWindow.CurrentCount = p_CurrentCount;
            m_ProgressWindow.ProgressText = p_ProgressText;

            m_ProgressWindow.Refresh();
        }

        private void UpdateStepProgress(int p_CurrentStepCount, string p_ProgressStepText)
        {
            UpdateStepProgress(0, p_CurrentStepCount, p_ProgressStepText);
        }

        /// <summary>
        /// Same rule for the step bar: 0 leaves MaxStepCount unchanged, so NewSchedule sets 4 once
        /// and then just advances.
        /// </summary>
        private void UpdateStepProgress(int p_MaxStepCount, int p_CurrentStepCount, string p_ProgressStepText)
        {
            if (p_MaxStepCount != 0)
            {
                m_ProgressWindow.MaxStepCount = p_MaxStepCount;
            }

            m_ProgressWindow.CurrentStepCount = p_CurrentStepCount;
            m_ProgressWindow.ProgressStepText = p_ProgressStepText;

            m_ProgressWindow.Refresh();
        }

        #endregion

        /// <summary>
        /// Gets the registry key.
        /// </summary>
        private string RegistryKey => this.Context.RootRegistryKey + "\\Recently Imported Projects";

        /// <summary>
        /// Persists the data to registry.
        /// </summary>
        /// <param name="p_FileName">The file name.</param>
        /// <param name="p_Item">The registry item to set.</param>
        private void PersistToRegistry(string p_FileName, string p_Item)
        {
            RegistryUtil.WriteValue(this.RegistryKey, p_Item, p_FileName);
        }

        /// <summary>
        /// Reads from registry.
        /// </summary>
        /// <param name="p_Item">The registry item to read.</param>
        /// <returns>System.String.</returns>
        private string ReadFromRegistry(string p_Item)
        {
            // Returns an empty string when the value has never been written.
            return RegistryUtil.ReadValue(this.RegistryKey, p_Item, "");
        }

        /// <summary>
        /// Extracts the embedded file to a temporary path, builds a schedule from it under the
        /// stored key and reattaches the task sheets by their fixed names. The temporary file is
        /// deleted in every case, and exceptions go back to ReadScheduleRecords, which skips that
        /// record.
        /// </summary>
        private void ReconstituteSchedule(string p_UniqueKey, Workbook p_Workbook)
        {
            string tempFilePath = string.Empty;

            try
            {
                // Creates an empty temporary file, which CreateFileFromStorage then fills with the
                // stored data.
                tempFilePath = Path.GetTempFileName();
                ExcelInternalDataStorage excelStorage = new ExcelInternalDataStorage();

                excelStorage.CreateFileFromStorage(p_Workbook, tempFilePath, string.Format(PERSISTED_DATA_NAME_TEMPLATE, p_UniqueKey), false);

                if (m_SraSchedule == null)
                {
                    //Setup collection of Schedules
                    m_SraSchedule = new List<SRASchedule>();
                }

                // As in NewSchedule, the setup macro runs only when this is the first schedule in
                // the list.
                if (m_SraSchedule.Count == 0)
                {
                    Context.ExcelApplication.Run("Risk.xla!" + SETUP_AFTER_ITER_MACRO_NAME);
                }

                //Add Schedule object to the list
                m_SraSchedule.Add(new SRASchedule(this.Context, tempFilePath, p_UniqueKey));

                // The schedule just added is the last entry; it gets the sheets that InsertTasks
                // created when the schedule was first imported.
                m_SraSchedule[m_SraSchedule.Count - 1].Settings.TaskModelWS = p_Workbook.GetWorksheet("Model");
                m_SraSchedule[m_SraSchedule.Count - 1].Settings.TaskOriginalDataWS = p_Workbook.GetWorksheet("ProjectFieldVal");
                m_SraSchedule[m_SraSchedule.Count - 1].Settings.TaskScheduleWS = p_Workbook.GetWorksheet("Schedule");
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Remove the temporary files,
                File.Delete(tempFilePath);
            }
        }

    }
}
