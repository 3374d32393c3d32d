/*
 * Holds the schedule import options and saves or loads them through an AddinPersistenceStore on
 * the workbook's ro_SRA_Main sheet under XLNAME_ROOT. Five of them are persisted.
 * SchedulePlacement and the temporary file path live only in memory, and ScheduleType is worked
 * out from the file on each read. A save also refreshes the workbook's ScheduleFileName defined
 * name so it shows the file-name part of the stored path. Saves switch the owning SRAMain to
 * SettingsUpdate and take an Excel interface state, and both are restored in finally.
 */
using System;
using DTXLNative = Galvator.DT.XLUtil.Native;
using DTXLUtil = Galvator.DT.XLUtil;
using Galvator.Risk.Schedule;
using DTCore =Galvator.DT.Core;

namespace Galvator.Risk.SRA
{
    internal class SRAImportSettings
    {
        private readonly string m_TempFileLocation;
        private readonly SRAMain m_SRAMain;

        #region  SRA Import Constants

        /// <summary>
        /// Workbook root for these keys. The same constant also builds the name that the
        /// ScheduleFileName formula refers to, so changing it moves both together.
        /// </summary>
        internal const string XLNAME_ROOT = "__SRA_ImportScheduleSettings";

        internal const string SETTINGID_FILELOCATION = "FileLocation";
        internal const string SETTINGID_TASKTIMEUNITTYPE = "TaskTimeUnitType";
        internal const string SETTINGID_PERFORMAUDITSCAN = "PerformAuditScan";
        internal const string SETTINGID_REVIEWMODELCHANGES = "ReviewModelChanges";
        internal const string SETTINGID_LANGUAGE = "Language";
        internal const string SETTINGID_REIMPORT = "Reimport";
        internal const string SETTINGID_SCHEDULETYPE = "ScheduleType";
        #endregion // Constants

        #region Constructors

        /// <summary>
        /// The chained constructor runs first and leaves FileLocation null with placement
        /// ActiveWorkbook. Only after that is the temporary path stored.
        /// </summary>
        public SRAImportSettings(SRAMain p_SRAMain, string p_TempFileLocation)
            : this(p_SRAMain, null, SchedulePlacement.ActiveWorkbook)
        {
            m_TempFileLocation = p_TempFileLocation;
        }

        /// <summary>
        /// Audit scan and change review start on, and the language comes from the context.
        /// TaskTimeUnitType is not set here, so it holds its enum's zero value until a read.
        /// </summary>
        public SRAImportSettings(SRAMain p_SRAMain, string p_FileLocation, SchedulePlacement p_SchedulePlacement)
        {
            m_SRAMain = p_SRAMain;
            FileLocation = p_FileLocation;
            SchedulePlacement = p_SchedulePlacement;
            PerformAuditScan = true;
            ReviewModelChanges = true;
            Language = m_SRAMain.Context.Language;
        }

        #endregion //Constructors

        #region Properties

        /// <summary>
        /// Falls back to FileLocation when the temporary file does not exist; for example, a
        /// temporary path whose file was deleted yields FileLocation.
        /// </summary>
        internal string TempFileLocation => DTCore.FileUtil.FileExists(m_TempFileLocation) ? m_TempFileLocation : FileLocation;

        internal string FileLocation { get; set; }

        internal TaskTimeUnitType TaskTimeUnitType { get; set; }

        internal bool PerformAuditScan { get; set; }

        internal SchedulePlacement SchedulePlacement { get; set; }

        internal bool ReviewModelChanges { get; set; }

        /// <summary>
        /// Recomputed on every get, which touches the file system each time. It prefers
        /// FileLocation and falls back to TempFileLocation when FileLocation is null or empty. It
        /// returns Unknown without calling AsposeSchedule when no path remains or the file does not
        /// exist.
        /// </summary>
        internal ScheduleType ScheduleType
        {
            get
            {
                var l_FilePath = string.IsNullOrEmpty(FileLocation) ? TempFileLocation : FileLocation;
                var l_Type = ScheduleType.Unknown;
                if (string.IsNullOrEmpty(l_FilePath) || !DTCore.FileUtil.FileExists(l_FilePath))
                    return l_Type;
                l_Type = AsposeSchedule.GetScheduleType(l_FilePath);
                return l_Type;
            }
        }

        internal DTCore.Language Language { get; set; }

        #endregion //Properties

        #region Public methods

        public void SaveToWorkbook(Microsoft.Office.Interop.Excel.Workbook p_Workbook)
        {
            DTXLUtil.InterfaceState interfaceState = null;
            OperationState l_PreviousState = m_SRAMain.OperationState;

            try
            {
                interfaceState = DTXLUtil.XLApplication.SetInterfaceState(p_Workbook.Application);

                m_SRAMain.OperationState = OperationState.SettingsUpdate;
                var sheet = p_Workbook.GetSRASheetByName("ro_SRA_Main", false);
                if (sheet == null)
                    throw new DTCore.PalDisplayableException("Serialization worksheet was not found in the active workbook.");

                var l_Store = new DTXLUtil.AddinPersistenceStore(m_SRAMain.Context, sheet, XLNAME_ROOT);
                WriteProperties(l_Store);

                // Runs after WriteProperties so the defined name refers to the store entry that
                // has just been written.
                UpdateScheduleFileNameExcelName(p_Workbook);
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                m_SRAMain.OperationState = l_PreviousState;
                interfaceState?.Restore(p_Workbook.Application);
            }
        }

        public void SaveToWorkbook()
        {
            Microsoft.Office.Interop.Excel.Workbook l_WB = m_SRAMain.Context.ExcelApplication.ActiveWorkbook;
            SaveToWorkbook(l_WB);
        }

        public void ReadFromWorkbook(Microsoft.Office.Interop.Excel.Workbook p_Workbook)
        {
            var sheet = p_Workbook.GetSRASheetByName("ro_SRA_Main",false);
            if (sheet == null)
                throw new DTCore.PalDisplayableException("Serialization worksheet was not found in the active workbook.");

            var l_Store = new DTXLUtil.AddinPersistenceStore(m_SRAMain.Context, sheet, XLNAME_ROOT);
            ReadProperties(l_Store);
        }

        public void ReadFromWorkbook()
        {
            Microsoft.Office.Interop.Excel.Workbook l_WB = m_SRAMain.Context.ExcelApplication.ActiveWorkbook;
            ReadFromWorkbook(l_WB);
        }
        #endregion //Public methods

        #region Internal methods
        /// <summary>
        /// An empty store yields an empty FileLocation, both flags true, Hours, and the context
        /// language.
        /// </summary>
        private void ReadProperties(DTCore.PersistenceStore p_Store)
        {
            FileLocation = p_Store.ReadValue(SETTINGID_FILELOCATION, null, string.Empty);
            PerformAuditScan = p_Store.ReadValue(SETTINGID_PERFORMAUDITSCAN, null,true);
            // Both read and write pass SETTINGID_REIMPORT as the second argument for this key,
            // unlike the others, so the two calls must keep matching.
            ReviewModelChanges = p_Store.ReadValue(SETTINGID_REVIEWMODELCHANGES, SETTINGID_REIMPORT, true);

            TaskTimeUnitType = p_Store.ReadEnum(SETTINGID_TASKTIMEUNITTYPE, null, TaskTimeUnitType.Hours);
            Language = p_Store.ReadEnum(SETTINGID_LANGUAGE, null, m_SRAMain.Context.Language);
        }


        private void WriteProperties(DTCore.PersistenceStore p_Store)
        {
            p_Store.WriteValue(SETTINGID_FILELOCATION, null, FileLocation);
            p_Store.WriteValue(SETTINGID_PERFORMAUDITSCAN, null, PerformAuditScan);
            p_Store.WriteValue(SETTINGID_REVIEWMODELCHANGES, SETTINGID_REIMPORT, ReviewModelChanges);
            p_Store.WriteEnum(SETTINGID_TASKTIMEUNITTYPE, null, TaskTimeUnitType);
            p_Store.WriteEnum(SETTINGID_LANGUAGE, null, Language);
        }

        /// <summary>
        /// Update the SRA ScheduleFileName excel name to show correct schedule filepath.
        /// </summary>
        private void UpdateScheduleFileNameExcelName(Microsoft.Office.Interop.Excel.Workbook l_Workbook)
        {
            string l_RefersTo = $"ro_SRA_Main!{XLNAME_ROOT}_{SETTINGID_FILELOCATION}";
            // Excel formula returning the text after the last backslash of the stored path. It
            // counts backslashes as the length difference, SUBSTITUTE swaps that last one for ~,
            // FIND locates it, and RIGHT takes the rest. For example, C:\Plans\a.mpp (14 chars, 2
            // backslashes) becomes C:\Plans~a.mpp with ~ at 9, and RIGHT(…, 5) gives a.mpp. With
            // no backslash, SUBSTITUTE errors and IFERROR returns a blank.
            string l_FullNameFormula = @"=IFERROR(RIGHT(" + l_RefersTo + @",LEN(" + l_RefersTo + @")-FIND(""~"",SUBSTITUTE(" + l_RefersTo + @",""\"",""~"",LEN(" + l_RefersTo + @")-LEN(SUBSTITUTE(" + l_RefersTo + @",""\"","""")))))," + '\"' + '\"' + ")";
            // The formula is built with English function names and comma separators, then passed
            // through TranslateFormula before it is set as the name's local formula.
            string l_EnglishFormula = m_SRAMain.Context.ExcelLocalization.TranslateFormula(l_FullNameFormula);
            DTXLUtil.XLWorkbook.DefinedNameSetLocalFormula(l_Workbook, "ScheduleFileName", l_EnglishFormula);
        }
        #endregion //Internal methods
    }
}
