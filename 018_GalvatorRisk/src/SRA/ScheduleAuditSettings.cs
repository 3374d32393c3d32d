/*
 * Holds eleven Enabled flags and two lag thresholds, and copies them between built-in defaults, a
 * registry path and an AddinPersistenceStore on the workbook's ro_SRA_Main sheet under
 * XLNAME_ROOT. Each value is stored under the name of its own property through nameof, so renaming
 * a property moves its key and strands what was saved before. ReadProperties and WriteProperties
 * cover the same thirteen properties. Saves switch the owning SRAMain to SettingsUpdate and take
 * an Excel interface state, and both are restored in finally.
 */
using System;
using DTXLNative = Galvator.DT.XLUtil.Native;
using DTXLUtil = Galvator.DT.XLUtil;
using Galvator.Risk.Schedule;
using DTReporting = Galvator.DT.Reporting;
using DTCore = Galvator.DT.Core;

namespace Galvator.Risk.SRA
{
    internal class ScheduleAuditSettings
    {
        private readonly SRAMain m_SRAMain;
        /// <summary>
        /// Set once in the constructor from Context.SettingDefaults[false] plus REGISTRY_ROOT.
        /// SaveAsDefaults and ReadDefaults always use it, even when the constructor read internal
        /// defaults.
        /// </summary>
        private readonly string m_DefaultsRegistryPath;


        #region Constants
        internal const string REGISTRY_ROOT = @"\SRA\ScheduleAuditSettings";
        internal const string XLNAME_ROOT = "__SRA_ScheduleAuditSettings";
        #endregion // Constants
        #region Constructor
        /// <summary>
        /// p_UseInternalDefaults picks built-in defaults as the initial source instead of the
        /// registry. Either way, all thirteen properties are assigned before the constructor
        /// returns.
        /// </summary>
        internal ScheduleAuditSettings(SRAMain p_SRAMain, bool p_UseInternalDefaults = false)
        {
            m_SRAMain = p_SRAMain;
            m_DefaultsRegistryPath = p_SRAMain.Context.SettingDefaults[false] + REGISTRY_ROOT;
            DTCore.PersistenceStore l_Store = p_UseInternalDefaults
                ? new DTCore.PersistenceStore(DTCore.PersistenceStore.StorageLocation.InternalDefaults)
                : new DTCore.PersistenceStore(DTCore.PersistenceStore.StorageLocation.Registry,
                        m_DefaultsRegistryPath);
            ReadProperties(l_Store);
        }
        #endregion //Constructor

        #region Properties
        /// <summary>
        /// Auto-properties with no validation; whatever is assigned is what WriteProperties stores.
        /// </summary>
        internal bool PositiveLagsEnabled { get; set; }
        internal bool NegativeLagsEnabled { get; set; }
        internal bool ConstraintsStartEnabled { get; set; }
        internal bool ConstraintsFinishEnabled { get; set; }
        internal bool NoPredecessorsEnabled { get; set; }
        internal bool NoSucessorsEnabled { get; set; }
        internal bool StartToFinishLinksEnabled { get; set; }
        internal bool TaskOutOfSequenceEnabled { get; set; }
        internal bool InProgressNonFlatEnabled { get; set; }
        internal bool ContainsSubProjectEnabled { get; set; }
        internal bool ContainsManualTaskEnabled { get; set; }
        /// <summary>
        /// Thresholds accept any double, and nothing here checks sign or range; for example, a
        /// negative PositiveLagsThreshold is stored as given.
        /// </summary>
        internal double PositiveLagsThreshold { get; set; }
        internal double NegativeLagsThreshold { get; set; }
        #endregion //Properties
        #region Public methods
        /// <summary>
        /// Writes the current values as registry defaults and leaves the workbook untouched.
        /// </summary>
        public void SaveAsDefaults()
        {
            DTCore.PersistenceStore l_Store = new DTCore.PersistenceStore(DTCore.PersistenceStore.StorageLocation.Registry,
                    m_DefaultsRegistryPath);
            WriteProperties(l_Store);
        }

        /// <summary>
        /// Overwrites all thirteen properties from the registry.
        /// </summary>
        public void ReadDefaults()
        {
            DTCore.PersistenceStore l_Store = new DTCore.PersistenceStore(DTCore.PersistenceStore.StorageLocation.Registry,
                    m_DefaultsRegistryPath);
            ReadProperties(l_Store);
        }
        public void SaveToWorkbook(Microsoft.Office.Interop.Excel.Workbook p_Workbook)
        {
            // Captured before the switch so finally restores it whether or not the write throws.
            var l_PreviousState = m_SRAMain.OperationState;
            m_SRAMain.OperationState = OperationState.SettingsUpdate;
            DTXLUtil.InterfaceState interfaceState = null;
            try
            {
                // If this throws, interfaceState stays null and the null-conditional Restore is
                // skipped, while OperationState is still put back.
                interfaceState = DTXLUtil.XLApplication.SetInterfaceState(p_Workbook.Application);

                var sheet = p_Workbook.GetSRASheetByName("ro_SRA_Main", false);
                // A workbook without the serialization sheet stops the save with a displayable
                // exception before anything is written.
                if (sheet == null)
                    throw new DTCore.PalDisplayableException("Serialization worksheet was not found in the active workbook.");

                var l_Store = new DTXLUtil.AddinPersistenceStore(m_SRAMain.Context, sheet, XLNAME_ROOT);
                WriteProperties(l_Store);
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                interfaceState?.Restore(p_Workbook.Application);

                m_SRAMain.OperationState = l_PreviousState;
            }

        }

        public void SaveToWorkbook()
        {
            Microsoft.Office.Interop.Excel.Workbook l_WB = m_SRAMain.Context.ExcelApplication.ActiveWorkbook;
            SaveToWorkbook(l_WB);
        }

        /// <summary>
        /// Reading leaves OperationState and the interface state alone.
        /// </summary>
        public void ReadFromWorkbook(Microsoft.Office.Interop.Excel.Workbook p_Workbook)
        {
            Microsoft.Office.Interop.Excel.Worksheet sheet = p_Workbook.GetSRASheetByName("ro_SRA_Main", false);
            if (sheet == null)
                throw new DTCore.PalDisplayableException("Serialization worksheet was not found in the active workbook.");

            DTXLUtil.AddinPersistenceStore l_Store = new DTXLUtil.AddinPersistenceStore(m_SRAMain.Context, sheet, XLNAME_ROOT);
            ReadProperties(l_Store);
        }

        /// <summary>
        /// Reads from whichever workbook is active at the moment of the call.
        /// </summary>
        public void ReadFromWorkbook()
        {
            Microsoft.Office.Interop.Excel.Workbook l_WB = m_SRAMain.Context.ExcelApplication.ActiveWorkbook;
            ReadFromWorkbook(l_WB);
        }
        #endregion //Public methods
        #region Internal methods
        /// <summary>
        /// Each flag falls back to true and each threshold to 0 when its key is absent, so an empty
        /// store sets all eleven flags true with zero thresholds.
        /// </summary>
        private void ReadProperties(DTCore.PersistenceStore p_Store)
        {
            PositiveLagsEnabled = p_Store.ReadValue(nameof(PositiveLagsEnabled), null, p_DefaultValue: true);
            NegativeLagsEnabled = p_Store.ReadValue(nameof(NegativeLagsEnabled), null, p_DefaultValue: true);
            ConstraintsStartEnabled = p_Store.ReadValue(nameof(ConstraintsStartEnabled), null, p_DefaultValue: true);
            ConstraintsFinishEnabled =  p_Store.ReadValue(nameof(ConstraintsFinishEnabled), null, p_DefaultValue: true);
            NoPredecessorsEnabled = p_Store.ReadValue(nameof(NoPredecessorsEnabled), null, p_DefaultValue: true);
            // The key is the property name exactly as spelled, so renaming the property changes
            // the key and earlier saved values are no longer read.
            NoSucessorsEnabled =  p_Store.ReadValue(nameof(NoSucessorsEnabled), null, p_DefaultValue: true);
            StartToFinishLinksEnabled = p_Store.ReadValue(nameof(StartToFinishLinksEnabled), null, p_DefaultValue: true);
            TaskOutOfSequenceEnabled = p_Store.ReadValue(nameof(TaskOutOfSequenceEnabled), null, p_DefaultValue: true);
            ContainsManualTaskEnabled = p_Store.ReadValue(nameof(ContainsManualTaskEnabled), null, p_DefaultValue: true);
            InProgressNonFlatEnabled = p_Store.ReadValue(nameof(InProgressNonFlatEnabled), null, p_DefaultValue: true);
            ContainsSubProjectEnabled = p_Store.ReadValue(nameof(ContainsSubProjectEnabled), null, p_DefaultValue: true);
            PositiveLagsThreshold = p_Store.ReadValue(nameof(PositiveLagsThreshold), null, 0);
            NegativeLagsThreshold = p_Store.ReadValue(nameof(NegativeLagsThreshold), null, 0);
        }

        /// <summary>
        /// Writes the same thirteen keys that ReadProperties reads, each with null as the second
        /// argument.
        /// </summary>
        private void WriteProperties(DTCore.PersistenceStore p_Store)
        {
            p_Store.WriteValue(nameof(PositiveLagsEnabled), null, PositiveLagsEnabled);
            p_Store.WriteValue(nameof(NegativeLagsEnabled), null, NegativeLagsEnabled);
            p_Store.WriteValue(nameof(ConstraintsStartEnabled), null, ConstraintsStartEnabled);
            p_Store.WriteValue(nameof(ConstraintsFinishEnabled), null, ConstraintsFinishEnabled);
            p_Store.WriteValue(nameof(NoPredecessorsEnabled), null, NoPredecessorsEnabled);
            p_Store.WriteValue(nameof(NoSucessorsEnabled), null, NoSucessorsEnabled);
            p_Store.WriteValue(nameof(StartToFinishLinksEnabled), null, StartToFinishLinksEnabled);
            p_Store.WriteValue(nameof(TaskOutOfSequenceEnabled), null, TaskOutOfSequenceEnabled);
            p_Store.WriteValue(nameof(PositiveLagsThreshold), null, PositiveLagsThreshold);
            p_Store.WriteValue(nameof(NegativeLagsThreshold), null, NegativeLagsThreshold);
            p_Store.WriteValue(nameof(ContainsManualTaskEnabled), null, ContainsManualTaskEnabled);
            p_Store.WriteValue(nameof(InProgressNonFlatEnabled), null, InProgressNonFlatEnabled);
            p_Store.WriteValue(nameof(ContainsSubProjectEnabled), null, ContainsSubProjectEnabled);
        }
        #endregion //Internal methods
    }
}
